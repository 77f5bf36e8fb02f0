<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParametros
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmParametros))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.fraServidorPhoenix = New System.Windows.Forms.GroupBox()
        Me.leabPort = New System.Windows.Forms.Label()
        Me.leab_serv = New System.Windows.Forms.Label()
        Me.txtPortaPhoenixServer = New System.Windows.Forms.TextBox()
        Me.txtIPPhoenixServer = New System.Windows.Forms.TextBox()
        Me.fraTransferenciaTela = New System.Windows.Forms.GroupBox()
        Me.txtURL = New System.Windows.Forms.TextBox()
        Me.txtPortaIntegracao = New System.Windows.Forms.TextBox()
        Me.TxtPorta = New System.Windows.Forms.Label()
        Me.Rad_txt = New System.Windows.Forms.RadioButton()
        Me.Rad_url = New System.Windows.Forms.RadioButton()
        Me.Rad_tcpip = New System.Windows.Forms.RadioButton()
        Me.fraPABX = New System.Windows.Forms.GroupBox()
        Me.txtSenhaBANCO = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkRota = New System.Windows.Forms.CheckBox()
        Me.txtRota = New System.Windows.Forms.TextBox()
        Me.Rota = New System.Windows.Forms.Label()
        Me.txtSenhaPABX = New System.Windows.Forms.TextBox()
        Me.lblSenhaPABX = New System.Windows.Forms.Label()
        Me.Captura = New System.Windows.Forms.Label()
        Me.chkSenhaPABX = New System.Windows.Forms.CheckBox()
        Me.Retenção = New System.Windows.Forms.Label()
        Me.txtRetencao = New System.Windows.Forms.TextBox()
        Me.txtCaptura = New System.Windows.Forms.TextBox()
        Me.Aguardarlin = New System.Windows.Forms.Label()
        Me.txtTmpLinha = New System.Windows.Forms.TextBox()
        Me.txtRamal = New System.Windows.Forms.TextBox()
        Me.ramal = New System.Windows.Forms.Label()
        Me.Externa = New System.Windows.Forms.Label()
        Me.txtLinhaExterna = New System.Windows.Forms.TextBox()
        Me.Refphoenix = New System.Windows.Forms.GroupBox()
        Me.chkQualificarInternas = New System.Windows.Forms.CheckBox()
        Me.Chk_bloqueotransfer = New System.Windows.Forms.CheckBox()
        Me.chkQualificar = New System.Windows.Forms.CheckBox()
        Me.chkPosicaoTela = New System.Windows.Forms.CheckBox()
        Me.chkPopUP = New System.Windows.Forms.CheckBox()
        Me.txtModuloWEB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Chk_pausaLogin = New System.Windows.Forms.CheckBox()
        Me.chkretornoligacao = New System.Windows.Forms.CheckBox()
        Me.chk_solicperm = New System.Windows.Forms.CheckBox()
        Me.chk_bloqueiocaptura = New System.Windows.Forms.CheckBox()
        Me.chkAtendimentoAutomatico = New System.Windows.Forms.CheckBox()
        Me.chkAlertaFilaEspera = New System.Windows.Forms.CheckBox()
        Me.chkPrimeiroPlano = New System.Windows.Forms.CheckBox()
        Me.chkSempreVisivel = New System.Windows.Forms.CheckBox()
        Me.chkPowerDialing = New System.Windows.Forms.CheckBox()
        Me.chkQualificarFechar = New System.Windows.Forms.CheckBox()
        Me.fraAudio = New System.Windows.Forms.GroupBox()
        Me.cmdArquivoAudio = New System.Windows.Forms.Button()
        Me.txtWav = New System.Windows.Forms.TextBox()
        Me.Arqwav = New System.Windows.Forms.Label()
        Me.rad_placasom = New System.Windows.Forms.RadioButton()
        Me.rad_autofalanteinterno = New System.Windows.Forms.RadioButton()
        Me.Dispgravaçao = New System.Windows.Forms.GroupBox()
        Me.chkAudioWindows = New System.Windows.Forms.CheckBox()
        Me.lbloperpadrao = New System.Windows.Forms.Label()
        Me.lbldddlocal = New System.Windows.Forms.Label()
        Me.verscliente = New System.Windows.Forms.Label()
        Me.dspaudio = New System.Windows.Forms.ComboBox()
        Me.leabParametros = New System.Windows.Forms.Label()
        Me.rot_telausuario = New System.Windows.Forms.GroupBox()
        Me.chk_telaagendah = New System.Windows.Forms.RadioButton()
        Me.chk_telaagendav = New System.Windows.Forms.RadioButton()
        Me.chk_telapadrão = New System.Windows.Forms.RadioButton()
        Me.rot_nivelgrav = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.sldGravacao = New System.Windows.Forms.TrackBar()
        Me.rad_Linhaentr = New System.Windows.Forms.RadioButton()
        Me.rad_microfone = New System.Windows.Forms.RadioButton()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btngravar = New System.Windows.Forms.Button()
        Me.btncancela = New System.Windows.Forms.Button()
        Me.btnlicenca = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkIntegraHost = New System.Windows.Forms.CheckBox()
        Me.txtPortaPowerDialing = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkNAudio = New System.Windows.Forms.CheckBox()
        Me.chkAtivarLOG = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraServidorPhoenix.SuspendLayout()
        Me.fraTransferenciaTela.SuspendLayout()
        Me.fraPABX.SuspendLayout()
        Me.Refphoenix.SuspendLayout()
        Me.fraAudio.SuspendLayout()
        Me.Dispgravaçao.SuspendLayout()
        Me.rot_telausuario.SuspendLayout()
        Me.rot_nivelgrav.SuspendLayout()
        CType(Me.sldGravacao, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.ErrorImage = Nothing
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(10, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(24, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'fraServidorPhoenix
        '
        Me.fraServidorPhoenix.Controls.Add(Me.leabPort)
        Me.fraServidorPhoenix.Controls.Add(Me.leab_serv)
        Me.fraServidorPhoenix.Controls.Add(Me.txtPortaPhoenixServer)
        Me.fraServidorPhoenix.Controls.Add(Me.txtIPPhoenixServer)
        Me.fraServidorPhoenix.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraServidorPhoenix.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.fraServidorPhoenix.Location = New System.Drawing.Point(9, 44)
        Me.fraServidorPhoenix.Name = "fraServidorPhoenix"
        Me.fraServidorPhoenix.Size = New System.Drawing.Size(269, 83)
        Me.fraServidorPhoenix.TabIndex = 0
        Me.fraServidorPhoenix.TabStop = False
        Me.fraServidorPhoenix.Text = "Servidor LanmeZo"
        '
        'leabPort
        '
        Me.leabPort.AutoSize = True
        Me.leabPort.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.leabPort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.leabPort.Location = New System.Drawing.Point(5, 54)
        Me.leabPort.Name = "leabPort"
        Me.leabPort.Size = New System.Drawing.Size(143, 16)
        Me.leabPort.TabIndex = 2
        Me.leabPort.Text = "Porta LanmeZo Server"
        '
        'leab_serv
        '
        Me.leab_serv.AutoSize = True
        Me.leab_serv.BackColor = System.Drawing.Color.Transparent
        Me.leab_serv.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.leab_serv.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.leab_serv.Location = New System.Drawing.Point(5, 25)
        Me.leab_serv.Name = "leab_serv"
        Me.leab_serv.Size = New System.Drawing.Size(121, 16)
        Me.leab_serv.TabIndex = 0
        Me.leab_serv.Text = "IP LanmeZo Server"
        '
        'txtPortaPhoenixServer
        '
        Me.txtPortaPhoenixServer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPortaPhoenixServer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtPortaPhoenixServer.Location = New System.Drawing.Point(152, 54)
        Me.txtPortaPhoenixServer.MaxLength = 100
        Me.txtPortaPhoenixServer.Name = "txtPortaPhoenixServer"
        Me.txtPortaPhoenixServer.Size = New System.Drawing.Size(110, 23)
        Me.txtPortaPhoenixServer.TabIndex = 3
        '
        'txtIPPhoenixServer
        '
        Me.txtIPPhoenixServer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIPPhoenixServer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtIPPhoenixServer.Location = New System.Drawing.Point(152, 25)
        Me.txtIPPhoenixServer.MaxLength = 100
        Me.txtIPPhoenixServer.Name = "txtIPPhoenixServer"
        Me.txtIPPhoenixServer.Size = New System.Drawing.Size(110, 23)
        Me.txtIPPhoenixServer.TabIndex = 1
        '
        'fraTransferenciaTela
        '
        Me.fraTransferenciaTela.Controls.Add(Me.txtURL)
        Me.fraTransferenciaTela.Controls.Add(Me.txtPortaIntegracao)
        Me.fraTransferenciaTela.Controls.Add(Me.TxtPorta)
        Me.fraTransferenciaTela.Controls.Add(Me.Rad_txt)
        Me.fraTransferenciaTela.Controls.Add(Me.Rad_url)
        Me.fraTransferenciaTela.Controls.Add(Me.Rad_tcpip)
        Me.fraTransferenciaTela.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraTransferenciaTela.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.fraTransferenciaTela.Location = New System.Drawing.Point(9, 130)
        Me.fraTransferenciaTela.Name = "fraTransferenciaTela"
        Me.fraTransferenciaTela.Size = New System.Drawing.Size(269, 89)
        Me.fraTransferenciaTela.TabIndex = 2
        Me.fraTransferenciaTela.TabStop = False
        Me.fraTransferenciaTela.Text = "Transferência de Tela"
        '
        'txtURL
        '
        Me.txtURL.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtURL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtURL.Location = New System.Drawing.Point(77, 55)
        Me.txtURL.MaxLength = 100
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(185, 23)
        Me.txtURL.TabIndex = 5
        '
        'txtPortaIntegracao
        '
        Me.txtPortaIntegracao.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPortaIntegracao.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtPortaIntegracao.Location = New System.Drawing.Point(152, 25)
        Me.txtPortaIntegracao.MaxLength = 100
        Me.txtPortaIntegracao.Name = "txtPortaIntegracao"
        Me.txtPortaIntegracao.Size = New System.Drawing.Size(110, 23)
        Me.txtPortaIntegracao.TabIndex = 2
        '
        'TxtPorta
        '
        Me.TxtPorta.AutoSize = True
        Me.TxtPorta.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPorta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.TxtPorta.Location = New System.Drawing.Point(91, 25)
        Me.TxtPorta.Name = "TxtPorta"
        Me.TxtPorta.Size = New System.Drawing.Size(38, 16)
        Me.TxtPorta.TabIndex = 1
        Me.TxtPorta.Text = "Porta"
        '
        'Rad_txt
        '
        Me.Rad_txt.AutoSize = True
        Me.Rad_txt.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rad_txt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Rad_txt.Location = New System.Drawing.Point(13, 55)
        Me.Rad_txt.Name = "Rad_txt"
        Me.Rad_txt.Size = New System.Drawing.Size(50, 20)
        Me.Rad_txt.TabIndex = 4
        Me.Rad_txt.TabStop = True
        Me.Rad_txt.Text = "TXT"
        Me.Rad_txt.UseVisualStyleBackColor = True
        '
        'Rad_url
        '
        Me.Rad_url.AutoSize = True
        Me.Rad_url.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rad_url.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Rad_url.Location = New System.Drawing.Point(13, 41)
        Me.Rad_url.Name = "Rad_url"
        Me.Rad_url.Size = New System.Drawing.Size(48, 20)
        Me.Rad_url.TabIndex = 3
        Me.Rad_url.TabStop = True
        Me.Rad_url.Text = "URL"
        Me.Rad_url.UseVisualStyleBackColor = True
        Me.Rad_url.Visible = False
        '
        'Rad_tcpip
        '
        Me.Rad_tcpip.AutoSize = True
        Me.Rad_tcpip.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rad_tcpip.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Rad_tcpip.Location = New System.Drawing.Point(13, 25)
        Me.Rad_tcpip.Name = "Rad_tcpip"
        Me.Rad_tcpip.Size = New System.Drawing.Size(65, 20)
        Me.Rad_tcpip.TabIndex = 0
        Me.Rad_tcpip.TabStop = True
        Me.Rad_tcpip.Text = "TCP/IP"
        Me.Rad_tcpip.UseVisualStyleBackColor = True
        '
        'fraPABX
        '
        Me.fraPABX.BackColor = System.Drawing.Color.Transparent
        Me.fraPABX.Controls.Add(Me.txtSenhaBANCO)
        Me.fraPABX.Controls.Add(Me.Label3)
        Me.fraPABX.Controls.Add(Me.chkRota)
        Me.fraPABX.Controls.Add(Me.txtRota)
        Me.fraPABX.Controls.Add(Me.Rota)
        Me.fraPABX.Controls.Add(Me.txtSenhaPABX)
        Me.fraPABX.Controls.Add(Me.lblSenhaPABX)
        Me.fraPABX.Controls.Add(Me.Captura)
        Me.fraPABX.Controls.Add(Me.chkSenhaPABX)
        Me.fraPABX.Controls.Add(Me.Retenção)
        Me.fraPABX.Controls.Add(Me.txtRetencao)
        Me.fraPABX.Controls.Add(Me.txtCaptura)
        Me.fraPABX.Controls.Add(Me.Aguardarlin)
        Me.fraPABX.Controls.Add(Me.txtTmpLinha)
        Me.fraPABX.Controls.Add(Me.txtRamal)
        Me.fraPABX.Controls.Add(Me.ramal)
        Me.fraPABX.Controls.Add(Me.Externa)
        Me.fraPABX.Controls.Add(Me.txtLinhaExterna)
        Me.fraPABX.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraPABX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.fraPABX.Location = New System.Drawing.Point(287, 44)
        Me.fraPABX.Name = "fraPABX"
        Me.fraPABX.Size = New System.Drawing.Size(385, 83)
        Me.fraPABX.TabIndex = 1
        Me.fraPABX.TabStop = False
        Me.fraPABX.Text = "Parâmetros do PABX"
        '
        'txtSenhaBANCO
        '
        Me.txtSenhaBANCO.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenhaBANCO.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtSenhaBANCO.Location = New System.Drawing.Point(266, 139)
        Me.txtSenhaBANCO.MaxLength = 100
        Me.txtSenhaBANCO.Name = "txtSenhaBANCO"
        Me.txtSenhaBANCO.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSenhaBANCO.Size = New System.Drawing.Size(108, 23)
        Me.txtSenhaBANCO.TabIndex = 12
        Me.txtSenhaBANCO.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Label3.Location = New System.Drawing.Point(181, 142)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(82, 16)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Senha Banco"
        Me.Label3.Visible = False
        '
        'chkRota
        '
        Me.chkRota.AutoSize = True
        Me.chkRota.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRota.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkRota.Location = New System.Drawing.Point(184, 83)
        Me.chkRota.Name = "chkRota"
        Me.chkRota.Size = New System.Drawing.Size(132, 20)
        Me.chkRota.TabIndex = 8
        Me.chkRota.Text = "PABX c\ Rota Auto"
        Me.chkRota.UseVisualStyleBackColor = True
        Me.chkRota.Visible = False
        '
        'txtRota
        '
        Me.txtRota.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRota.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtRota.Location = New System.Drawing.Point(230, 112)
        Me.txtRota.MaxLength = 20
        Me.txtRota.Name = "txtRota"
        Me.txtRota.Size = New System.Drawing.Size(53, 23)
        Me.txtRota.TabIndex = 10
        Me.txtRota.Visible = False
        '
        'Rota
        '
        Me.Rota.AutoSize = True
        Me.Rota.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rota.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Rota.Location = New System.Drawing.Point(181, 112)
        Me.Rota.Name = "Rota"
        Me.Rota.Size = New System.Drawing.Size(34, 16)
        Me.Rota.TabIndex = 9
        Me.Rota.Text = "Rota"
        Me.Rota.Visible = False
        '
        'txtSenhaPABX
        '
        Me.txtSenhaPABX.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSenhaPABX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtSenhaPABX.Location = New System.Drawing.Point(265, 52)
        Me.txtSenhaPABX.MaxLength = 100
        Me.txtSenhaPABX.Name = "txtSenhaPABX"
        Me.txtSenhaPABX.Size = New System.Drawing.Size(108, 23)
        Me.txtSenhaPABX.TabIndex = 6
        '
        'lblSenhaPABX
        '
        Me.lblSenhaPABX.AutoSize = True
        Me.lblSenhaPABX.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSenhaPABX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lblSenhaPABX.Location = New System.Drawing.Point(180, 55)
        Me.lblSenhaPABX.Name = "lblSenhaPABX"
        Me.lblSenhaPABX.Size = New System.Drawing.Size(78, 16)
        Me.lblSenhaPABX.TabIndex = 5
        Me.lblSenhaPABX.Text = "Senha PABX"
        '
        'Captura
        '
        Me.Captura.AutoSize = True
        Me.Captura.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Captura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Captura.Location = New System.Drawing.Point(8, 142)
        Me.Captura.Name = "Captura"
        Me.Captura.Size = New System.Drawing.Size(53, 16)
        Me.Captura.TabIndex = 7
        Me.Captura.Text = "Captura"
        Me.Captura.Visible = False
        '
        'chkSenhaPABX
        '
        Me.chkSenhaPABX.AutoSize = True
        Me.chkSenhaPABX.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSenhaPABX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkSenhaPABX.Location = New System.Drawing.Point(183, 23)
        Me.chkSenhaPABX.Name = "chkSenhaPABX"
        Me.chkSenhaPABX.Size = New System.Drawing.Size(178, 20)
        Me.chkSenhaPABX.TabIndex = 2
        Me.chkSenhaPABX.Text = "Utilizar senha p\ discagem"
        Me.chkSenhaPABX.UseVisualStyleBackColor = True
        '
        'Retenção
        '
        Me.Retenção.AutoSize = True
        Me.Retenção.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Retenção.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Retenção.Location = New System.Drawing.Point(8, 115)
        Me.Retenção.Name = "Retenção"
        Me.Retenção.Size = New System.Drawing.Size(61, 16)
        Me.Retenção.TabIndex = 10
        Me.Retenção.Text = "Retenção"
        Me.Retenção.Visible = False
        '
        'txtRetencao
        '
        Me.txtRetencao.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRetencao.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtRetencao.Location = New System.Drawing.Point(125, 112)
        Me.txtRetencao.MaxLength = 20
        Me.txtRetencao.Name = "txtRetencao"
        Me.txtRetencao.Size = New System.Drawing.Size(42, 23)
        Me.txtRetencao.TabIndex = 3
        Me.txtRetencao.Visible = False
        '
        'txtCaptura
        '
        Me.txtCaptura.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCaptura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtCaptura.Location = New System.Drawing.Point(125, 141)
        Me.txtCaptura.MaxLength = 20
        Me.txtCaptura.Name = "txtCaptura"
        Me.txtCaptura.Size = New System.Drawing.Size(42, 23)
        Me.txtCaptura.TabIndex = 4
        Me.txtCaptura.Visible = False
        '
        'Aguardarlin
        '
        Me.Aguardarlin.AutoSize = True
        Me.Aguardarlin.BackColor = System.Drawing.Color.Transparent
        Me.Aguardarlin.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Aguardarlin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Aguardarlin.Location = New System.Drawing.Point(8, 85)
        Me.Aguardarlin.Name = "Aguardarlin"
        Me.Aguardarlin.Size = New System.Drawing.Size(95, 16)
        Me.Aguardarlin.TabIndex = 3
        Me.Aguardarlin.Text = "Aguardar Linha"
        Me.Aguardarlin.Visible = False
        '
        'txtTmpLinha
        '
        Me.txtTmpLinha.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTmpLinha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtTmpLinha.Location = New System.Drawing.Point(125, 82)
        Me.txtTmpLinha.MaxLength = 20
        Me.txtTmpLinha.Name = "txtTmpLinha"
        Me.txtTmpLinha.Size = New System.Drawing.Size(42, 23)
        Me.txtTmpLinha.TabIndex = 1
        Me.txtTmpLinha.Visible = False
        '
        'txtRamal
        '
        Me.txtRamal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRamal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtRamal.Location = New System.Drawing.Point(125, 22)
        Me.txtRamal.MaxLength = 50
        Me.txtRamal.Name = "txtRamal"
        Me.txtRamal.Size = New System.Drawing.Size(42, 23)
        Me.txtRamal.TabIndex = 1
        '
        'ramal
        '
        Me.ramal.AutoSize = True
        Me.ramal.BackColor = System.Drawing.Color.Transparent
        Me.ramal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ramal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.ramal.Location = New System.Drawing.Point(8, 25)
        Me.ramal.Name = "ramal"
        Me.ramal.Size = New System.Drawing.Size(74, 16)
        Me.ramal.TabIndex = 0
        Me.ramal.Text = "Ramal local"
        '
        'Externa
        '
        Me.Externa.AutoSize = True
        Me.Externa.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Externa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Externa.Location = New System.Drawing.Point(8, 55)
        Me.Externa.Name = "Externa"
        Me.Externa.Size = New System.Drawing.Size(89, 16)
        Me.Externa.TabIndex = 3
        Me.Externa.Text = "Linha Externa "
        '
        'txtLinhaExterna
        '
        Me.txtLinhaExterna.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLinhaExterna.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtLinhaExterna.Location = New System.Drawing.Point(125, 52)
        Me.txtLinhaExterna.MaxLength = 20
        Me.txtLinhaExterna.Name = "txtLinhaExterna"
        Me.txtLinhaExterna.Size = New System.Drawing.Size(42, 23)
        Me.txtLinhaExterna.TabIndex = 4
        '
        'Refphoenix
        '
        Me.Refphoenix.BackColor = System.Drawing.Color.Transparent
        Me.Refphoenix.Controls.Add(Me.chkQualificarInternas)
        Me.Refphoenix.Controls.Add(Me.Chk_bloqueotransfer)
        Me.Refphoenix.Controls.Add(Me.chkQualificar)
        Me.Refphoenix.Controls.Add(Me.chkPosicaoTela)
        Me.Refphoenix.Controls.Add(Me.chkPopUP)
        Me.Refphoenix.Controls.Add(Me.txtModuloWEB)
        Me.Refphoenix.Controls.Add(Me.Label4)
        Me.Refphoenix.Controls.Add(Me.Chk_pausaLogin)
        Me.Refphoenix.Controls.Add(Me.chkretornoligacao)
        Me.Refphoenix.Controls.Add(Me.chk_solicperm)
        Me.Refphoenix.Controls.Add(Me.chk_bloqueiocaptura)
        Me.Refphoenix.Controls.Add(Me.chkAtendimentoAutomatico)
        Me.Refphoenix.Controls.Add(Me.chkAlertaFilaEspera)
        Me.Refphoenix.Controls.Add(Me.chkPrimeiroPlano)
        Me.Refphoenix.Controls.Add(Me.chkSempreVisivel)
        Me.Refphoenix.Controls.Add(Me.chkPowerDialing)
        Me.Refphoenix.Controls.Add(Me.chkQualificarFechar)
        Me.Refphoenix.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Refphoenix.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Refphoenix.Location = New System.Drawing.Point(9, 223)
        Me.Refphoenix.Name = "Refphoenix"
        Me.Refphoenix.Size = New System.Drawing.Size(663, 158)
        Me.Refphoenix.TabIndex = 4
        Me.Refphoenix.TabStop = False
        Me.Refphoenix.Text = "Preferências LanmeZo Cliente"
        '
        'chkQualificarInternas
        '
        Me.chkQualificarInternas.AutoSize = True
        Me.chkQualificarInternas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkQualificarInternas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkQualificarInternas.Location = New System.Drawing.Point(508, 44)
        Me.chkQualificarInternas.Name = "chkQualificarInternas"
        Me.chkQualificarInternas.Size = New System.Drawing.Size(132, 20)
        Me.chkQualificarInternas.TabIndex = 10
        Me.chkQualificarInternas.Text = "Qualificar Internas"
        Me.chkQualificarInternas.UseVisualStyleBackColor = True
        '
        'Chk_bloqueotransfer
        '
        Me.Chk_bloqueotransfer.AutoSize = True
        Me.Chk_bloqueotransfer.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk_bloqueotransfer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Chk_bloqueotransfer.Location = New System.Drawing.Point(235, 146)
        Me.Chk_bloqueotransfer.Name = "Chk_bloqueotransfer"
        Me.Chk_bloqueotransfer.Size = New System.Drawing.Size(220, 20)
        Me.Chk_bloqueotransfer.TabIndex = 8
        Me.Chk_bloqueotransfer.Text = "Bloquear Transferência em Pausa"
        Me.Chk_bloqueotransfer.UseVisualStyleBackColor = True
        Me.Chk_bloqueotransfer.Visible = False
        '
        'chkQualificar
        '
        Me.chkQualificar.AutoSize = True
        Me.chkQualificar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkQualificar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkQualificar.Location = New System.Drawing.Point(508, 22)
        Me.chkQualificar.Name = "chkQualificar"
        Me.chkQualificar.Size = New System.Drawing.Size(81, 20)
        Me.chkQualificar.TabIndex = 9
        Me.chkQualificar.Text = "Qualificar"
        Me.chkQualificar.UseVisualStyleBackColor = True
        '
        'chkPosicaoTela
        '
        Me.chkPosicaoTela.AutoSize = True
        Me.chkPosicaoTela.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPosicaoTela.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkPosicaoTela.Location = New System.Drawing.Point(508, 88)
        Me.chkPosicaoTela.Name = "chkPosicaoTela"
        Me.chkPosicaoTela.Size = New System.Drawing.Size(129, 20)
        Me.chkPosicaoTela.TabIndex = 12
        Me.chkPosicaoTela.Text = "Reposicionar Tela"
        Me.chkPosicaoTela.UseVisualStyleBackColor = True
        '
        'chkPopUP
        '
        Me.chkPopUP.AutoSize = True
        Me.chkPopUP.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPopUP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkPopUP.Location = New System.Drawing.Point(264, 66)
        Me.chkPopUP.Name = "chkPopUP"
        Me.chkPopUP.Size = New System.Drawing.Size(118, 20)
        Me.chkPopUP.TabIndex = 7
        Me.chkPopUP.Text = "POP-UP Contato"
        Me.chkPopUP.UseVisualStyleBackColor = True
        '
        'txtModuloWEB
        '
        Me.txtModuloWEB.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtModuloWEB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtModuloWEB.Location = New System.Drawing.Point(320, 119)
        Me.txtModuloWEB.MaxLength = 100
        Me.txtModuloWEB.Name = "txtModuloWEB"
        Me.txtModuloWEB.Size = New System.Drawing.Size(330, 23)
        Me.txtModuloWEB.TabIndex = 14
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(231, 119)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 16)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Módulo WEB"
        '
        'Chk_pausaLogin
        '
        Me.Chk_pausaLogin.AutoSize = True
        Me.Chk_pausaLogin.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk_pausaLogin.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Chk_pausaLogin.Location = New System.Drawing.Point(13, 88)
        Me.Chk_pausaLogin.Name = "Chk_pausaLogin"
        Me.Chk_pausaLogin.Size = New System.Drawing.Size(157, 20)
        Me.Chk_pausaLogin.TabIndex = 3
        Me.Chk_pausaLogin.Text = "Login Com Pausa Ativa"
        Me.Chk_pausaLogin.UseVisualStyleBackColor = True
        '
        'chkretornoligacao
        '
        Me.chkretornoligacao.AutoSize = True
        Me.chkretornoligacao.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkretornoligacao.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkretornoligacao.Location = New System.Drawing.Point(264, 44)
        Me.chkretornoligacao.Name = "chkretornoligacao"
        Me.chkretornoligacao.Size = New System.Drawing.Size(224, 20)
        Me.chkretornoligacao.TabIndex = 6
        Me.chkretornoligacao.Text = "Retorno para Ligação Abandonada"
        Me.chkretornoligacao.UseVisualStyleBackColor = True
        '
        'chk_solicperm
        '
        Me.chk_solicperm.AutoSize = True
        Me.chk_solicperm.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_solicperm.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chk_solicperm.Location = New System.Drawing.Point(11, 146)
        Me.chk_solicperm.Name = "chk_solicperm"
        Me.chk_solicperm.Size = New System.Drawing.Size(190, 20)
        Me.chk_solicperm.TabIndex = 3
        Me.chk_solicperm.Text = "Solicitar permissão p/ pausa"
        Me.chk_solicperm.UseVisualStyleBackColor = True
        Me.chk_solicperm.Visible = False
        '
        'chk_bloqueiocaptura
        '
        Me.chk_bloqueiocaptura.AutoSize = True
        Me.chk_bloqueiocaptura.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_bloqueiocaptura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chk_bloqueiocaptura.Location = New System.Drawing.Point(13, 66)
        Me.chk_bloqueiocaptura.Name = "chk_bloqueiocaptura"
        Me.chk_bloqueiocaptura.Size = New System.Drawing.Size(202, 20)
        Me.chk_bloqueiocaptura.TabIndex = 2
        Me.chk_bloqueiocaptura.Text = "Bloquear Captura de Chamada"
        Me.chk_bloqueiocaptura.UseVisualStyleBackColor = True
        '
        'chkAtendimentoAutomatico
        '
        Me.chkAtendimentoAutomatico.AutoSize = True
        Me.chkAtendimentoAutomatico.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAtendimentoAutomatico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkAtendimentoAutomatico.Location = New System.Drawing.Point(264, 22)
        Me.chkAtendimentoAutomatico.Name = "chkAtendimentoAutomatico"
        Me.chkAtendimentoAutomatico.Size = New System.Drawing.Size(167, 20)
        Me.chkAtendimentoAutomatico.TabIndex = 5
        Me.chkAtendimentoAutomatico.Text = "Atendimento Automatico"
        Me.chkAtendimentoAutomatico.UseVisualStyleBackColor = True
        '
        'chkAlertaFilaEspera
        '
        Me.chkAlertaFilaEspera.AutoSize = True
        Me.chkAlertaFilaEspera.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAlertaFilaEspera.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkAlertaFilaEspera.Location = New System.Drawing.Point(13, 110)
        Me.chkAlertaFilaEspera.Name = "chkAlertaFilaEspera"
        Me.chkAlertaFilaEspera.Size = New System.Drawing.Size(147, 20)
        Me.chkAlertaFilaEspera.TabIndex = 4
        Me.chkAlertaFilaEspera.Text = "Alerta fila de espera "
        Me.chkAlertaFilaEspera.UseVisualStyleBackColor = True
        '
        'chkPrimeiroPlano
        '
        Me.chkPrimeiroPlano.AutoSize = True
        Me.chkPrimeiroPlano.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrimeiroPlano.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkPrimeiroPlano.Location = New System.Drawing.Point(13, 44)
        Me.chkPrimeiroPlano.Name = "chkPrimeiroPlano"
        Me.chkPrimeiroPlano.Size = New System.Drawing.Size(151, 20)
        Me.chkPrimeiroPlano.TabIndex = 1
        Me.chkPrimeiroPlano.Text = "Ativar Primeiro Plano "
        Me.chkPrimeiroPlano.UseVisualStyleBackColor = True
        '
        'chkSempreVisivel
        '
        Me.chkSempreVisivel.AutoSize = True
        Me.chkSempreVisivel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSempreVisivel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkSempreVisivel.Location = New System.Drawing.Point(13, 22)
        Me.chkSempreVisivel.Name = "chkSempreVisivel"
        Me.chkSempreVisivel.Size = New System.Drawing.Size(112, 20)
        Me.chkSempreVisivel.TabIndex = 0
        Me.chkSempreVisivel.Text = "Sempre Visivel"
        Me.chkSempreVisivel.UseVisualStyleBackColor = True
        '
        'chkPowerDialing
        '
        Me.chkPowerDialing.AutoSize = True
        Me.chkPowerDialing.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPowerDialing.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkPowerDialing.Location = New System.Drawing.Point(264, 88)
        Me.chkPowerDialing.Name = "chkPowerDialing"
        Me.chkPowerDialing.Size = New System.Drawing.Size(152, 20)
        Me.chkPowerDialing.TabIndex = 8
        Me.chkPowerDialing.Text = "POP-UP PowerDialing "
        Me.chkPowerDialing.UseVisualStyleBackColor = True
        '
        'chkQualificarFechar
        '
        Me.chkQualificarFechar.AutoSize = True
        Me.chkQualificarFechar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkQualificarFechar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkQualificarFechar.Location = New System.Drawing.Point(508, 66)
        Me.chkQualificarFechar.Name = "chkQualificarFechar"
        Me.chkQualificarFechar.Size = New System.Drawing.Size(135, 20)
        Me.chkQualificarFechar.TabIndex = 11
        Me.chkQualificarFechar.Text = "Qualificar e Fechar"
        Me.chkQualificarFechar.UseVisualStyleBackColor = True
        '
        'fraAudio
        '
        Me.fraAudio.Controls.Add(Me.cmdArquivoAudio)
        Me.fraAudio.Controls.Add(Me.txtWav)
        Me.fraAudio.Controls.Add(Me.Arqwav)
        Me.fraAudio.Controls.Add(Me.rad_placasom)
        Me.fraAudio.Controls.Add(Me.rad_autofalanteinterno)
        Me.fraAudio.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraAudio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.fraAudio.Location = New System.Drawing.Point(9, 382)
        Me.fraAudio.Name = "fraAudio"
        Me.fraAudio.Size = New System.Drawing.Size(663, 65)
        Me.fraAudio.TabIndex = 5
        Me.fraAudio.TabStop = False
        Me.fraAudio.Text = "Sinalização Sonora de Chamadas"
        '
        'cmdArquivoAudio
        '
        Me.cmdArquivoAudio.BackColor = System.Drawing.SystemColors.Control
        Me.cmdArquivoAudio.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmdArquivoAudio.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdArquivoAudio.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArquivoAudio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.cmdArquivoAudio.Location = New System.Drawing.Point(597, 31)
        Me.cmdArquivoAudio.Name = "cmdArquivoAudio"
        Me.cmdArquivoAudio.Size = New System.Drawing.Size(53, 27)
        Me.cmdArquivoAudio.TabIndex = 4
        Me.cmdArquivoAudio.Text = "Abrir"
        Me.cmdArquivoAudio.UseVisualStyleBackColor = False
        '
        'txtWav
        '
        Me.txtWav.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWav.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtWav.Location = New System.Drawing.Point(284, 34)
        Me.txtWav.MaxLength = 100
        Me.txtWav.Name = "txtWav"
        Me.txtWav.Size = New System.Drawing.Size(308, 23)
        Me.txtWav.TabIndex = 3
        '
        'Arqwav
        '
        Me.Arqwav.AutoSize = True
        Me.Arqwav.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Arqwav.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Arqwav.Location = New System.Drawing.Point(178, 37)
        Me.Arqwav.Name = "Arqwav"
        Me.Arqwav.Size = New System.Drawing.Size(80, 16)
        Me.Arqwav.TabIndex = 2
        Me.Arqwav.Text = "Arquivo Wav"
        '
        'rad_placasom
        '
        Me.rad_placasom.AutoSize = True
        Me.rad_placasom.BackColor = System.Drawing.Color.Transparent
        Me.rad_placasom.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rad_placasom.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rad_placasom.Location = New System.Drawing.Point(12, 40)
        Me.rad_placasom.Name = "rad_placasom"
        Me.rad_placasom.Size = New System.Drawing.Size(102, 20)
        Me.rad_placasom.TabIndex = 1
        Me.rad_placasom.TabStop = True
        Me.rad_placasom.Text = "Placa de som"
        Me.rad_placasom.UseVisualStyleBackColor = False
        '
        'rad_autofalanteinterno
        '
        Me.rad_autofalanteinterno.AutoSize = True
        Me.rad_autofalanteinterno.BackColor = System.Drawing.Color.Transparent
        Me.rad_autofalanteinterno.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rad_autofalanteinterno.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rad_autofalanteinterno.Location = New System.Drawing.Point(12, 20)
        Me.rad_autofalanteinterno.Name = "rad_autofalanteinterno"
        Me.rad_autofalanteinterno.Size = New System.Drawing.Size(136, 20)
        Me.rad_autofalanteinterno.TabIndex = 0
        Me.rad_autofalanteinterno.TabStop = True
        Me.rad_autofalanteinterno.Text = "Autofalante Interno"
        Me.rad_autofalanteinterno.UseVisualStyleBackColor = False
        '
        'Dispgravaçao
        '
        Me.Dispgravaçao.Controls.Add(Me.chkAtivarLOG)
        Me.Dispgravaçao.Controls.Add(Me.chkNAudio)
        Me.Dispgravaçao.Controls.Add(Me.chkAudioWindows)
        Me.Dispgravaçao.Controls.Add(Me.lbloperpadrao)
        Me.Dispgravaçao.Controls.Add(Me.lbldddlocal)
        Me.Dispgravaçao.Controls.Add(Me.verscliente)
        Me.Dispgravaçao.Controls.Add(Me.dspaudio)
        Me.Dispgravaçao.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Dispgravaçao.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Dispgravaçao.Location = New System.Drawing.Point(9, 448)
        Me.Dispgravaçao.Name = "Dispgravaçao"
        Me.Dispgravaçao.Size = New System.Drawing.Size(663, 74)
        Me.Dispgravaçao.TabIndex = 6
        Me.Dispgravaçao.TabStop = False
        Me.Dispgravaçao.Text = "Dispositivo de Gravação de Chamadas:"
        '
        'chkAudioWindows
        '
        Me.chkAudioWindows.AutoSize = True
        Me.chkAudioWindows.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.chkAudioWindows.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkAudioWindows.Location = New System.Drawing.Point(468, 25)
        Me.chkAudioWindows.Name = "chkAudioWindows"
        Me.chkAudioWindows.Size = New System.Drawing.Size(118, 20)
        Me.chkAudioWindows.TabIndex = 1
        Me.chkAudioWindows.Text = "PlugIn Windows"
        Me.chkAudioWindows.UseVisualStyleBackColor = True
        '
        'lbloperpadrao
        '
        Me.lbloperpadrao.AutoSize = True
        Me.lbloperpadrao.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbloperpadrao.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lbloperpadrao.Location = New System.Drawing.Point(367, 53)
        Me.lbloperpadrao.Name = "lbloperpadrao"
        Me.lbloperpadrao.Size = New System.Drawing.Size(137, 16)
        Me.lbloperpadrao.TabIndex = 3
        Me.lbloperpadrao.Text = "OPERADORA PADRÃO:"
        '
        'lbldddlocal
        '
        Me.lbldddlocal.AutoSize = True
        Me.lbldddlocal.BackColor = System.Drawing.Color.Transparent
        Me.lbldddlocal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbldddlocal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.lbldddlocal.Location = New System.Drawing.Point(224, 53)
        Me.lbldddlocal.Name = "lbldddlocal"
        Me.lbldddlocal.Size = New System.Drawing.Size(78, 16)
        Me.lbldddlocal.TabIndex = 2
        Me.lbldddlocal.Text = "DDD LOCAL:"
        '
        'verscliente
        '
        Me.verscliente.AutoSize = True
        Me.verscliente.BackColor = System.Drawing.Color.Transparent
        Me.verscliente.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.verscliente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.verscliente.Location = New System.Drawing.Point(13, 53)
        Me.verscliente.Name = "verscliente"
        Me.verscliente.Size = New System.Drawing.Size(134, 16)
        Me.verscliente.TabIndex = 1
        Me.verscliente.Text = "VERSÃO DO CLIENTE:"
        '
        'dspaudio
        '
        Me.dspaudio.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dspaudio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.dspaudio.FormattingEnabled = True
        Me.dspaudio.Location = New System.Drawing.Point(10, 24)
        Me.dspaudio.Name = "dspaudio"
        Me.dspaudio.Size = New System.Drawing.Size(445, 24)
        Me.dspaudio.TabIndex = 0
        '
        'leabParametros
        '
        Me.leabParametros.AutoSize = True
        Me.leabParametros.BackColor = System.Drawing.Color.Transparent
        Me.leabParametros.Font = New System.Drawing.Font("Tahoma", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.leabParametros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.leabParametros.Location = New System.Drawing.Point(44, 11)
        Me.leabParametros.Name = "leabParametros"
        Me.leabParametros.Size = New System.Drawing.Size(296, 25)
        Me.leabParametros.TabIndex = 0
        Me.leabParametros.Text = "Parâmetros LanmeZo Cliente"
        '
        'rot_telausuario
        '
        Me.rot_telausuario.BackColor = System.Drawing.Color.Transparent
        Me.rot_telausuario.Controls.Add(Me.chk_telaagendah)
        Me.rot_telausuario.Controls.Add(Me.chk_telaagendav)
        Me.rot_telausuario.Controls.Add(Me.chk_telapadrão)
        Me.rot_telausuario.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rot_telausuario.ForeColor = System.Drawing.Color.MediumBlue
        Me.rot_telausuario.Location = New System.Drawing.Point(-41, 220)
        Me.rot_telausuario.Name = "rot_telausuario"
        Me.rot_telausuario.Size = New System.Drawing.Size(664, 52)
        Me.rot_telausuario.TabIndex = 0
        Me.rot_telausuario.TabStop = False
        Me.rot_telausuario.Text = "Tela de Interface com o Usuário"
        Me.rot_telausuario.Visible = False
        '
        'chk_telaagendah
        '
        Me.chk_telaagendah.AutoSize = True
        Me.chk_telaagendah.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chk_telaagendah.Location = New System.Drawing.Point(437, 22)
        Me.chk_telaagendah.Name = "chk_telaagendah"
        Me.chk_telaagendah.Size = New System.Drawing.Size(177, 20)
        Me.chk_telaagendah.TabIndex = 26
        Me.chk_telaagendah.TabStop = True
        Me.chk_telaagendah.Text = "Agenda de Contados H"
        Me.chk_telaagendah.UseVisualStyleBackColor = True
        '
        'chk_telaagendav
        '
        Me.chk_telaagendav.AutoSize = True
        Me.chk_telaagendav.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chk_telaagendav.Location = New System.Drawing.Point(189, 22)
        Me.chk_telaagendav.Name = "chk_telaagendav"
        Me.chk_telaagendav.Size = New System.Drawing.Size(175, 20)
        Me.chk_telaagendav.TabIndex = 25
        Me.chk_telaagendav.TabStop = True
        Me.chk_telaagendav.Text = "Agenda de Contatos V"
        Me.chk_telaagendav.UseVisualStyleBackColor = True
        '
        'chk_telapadrão
        '
        Me.chk_telapadrão.AutoSize = True
        Me.chk_telapadrão.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chk_telapadrão.Location = New System.Drawing.Point(18, 22)
        Me.chk_telapadrão.Name = "chk_telapadrão"
        Me.chk_telapadrão.Size = New System.Drawing.Size(71, 20)
        Me.chk_telapadrão.TabIndex = 1
        Me.chk_telapadrão.TabStop = True
        Me.chk_telapadrão.Text = "Padrão"
        Me.chk_telapadrão.UseVisualStyleBackColor = True
        '
        'rot_nivelgrav
        '
        Me.rot_nivelgrav.Controls.Add(Me.Label2)
        Me.rot_nivelgrav.Controls.Add(Me.Label1)
        Me.rot_nivelgrav.Controls.Add(Me.sldGravacao)
        Me.rot_nivelgrav.Controls.Add(Me.rad_Linhaentr)
        Me.rot_nivelgrav.Controls.Add(Me.rad_microfone)
        Me.rot_nivelgrav.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rot_nivelgrav.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rot_nivelgrav.Location = New System.Drawing.Point(9, 450)
        Me.rot_nivelgrav.Name = "rot_nivelgrav"
        Me.rot_nivelgrav.Size = New System.Drawing.Size(663, 67)
        Me.rot_nivelgrav.TabIndex = 7
        Me.rot_nivelgrav.TabStop = False
        Me.rot_nivelgrav.Text = "Nível Para Garavação de Chamadas "
        Me.rot_nivelgrav.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(610, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "100%"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(275, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "0%"
        '
        'sldGravacao
        '
        Me.sldGravacao.Location = New System.Drawing.Point(268, 20)
        Me.sldGravacao.Maximum = 100
        Me.sldGravacao.Name = "sldGravacao"
        Me.sldGravacao.Size = New System.Drawing.Size(388, 45)
        Me.sldGravacao.TabIndex = 2
        '
        'rad_Linhaentr
        '
        Me.rad_Linhaentr.AutoSize = True
        Me.rad_Linhaentr.BackColor = System.Drawing.Color.Transparent
        Me.rad_Linhaentr.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rad_Linhaentr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rad_Linhaentr.Location = New System.Drawing.Point(11, 40)
        Me.rad_Linhaentr.Name = "rad_Linhaentr"
        Me.rad_Linhaentr.Size = New System.Drawing.Size(122, 20)
        Me.rad_Linhaentr.TabIndex = 1
        Me.rad_Linhaentr.TabStop = True
        Me.rad_Linhaentr.Text = "Linha de Entrada"
        Me.rad_Linhaentr.UseVisualStyleBackColor = False
        '
        'rad_microfone
        '
        Me.rad_microfone.AutoSize = True
        Me.rad_microfone.BackColor = System.Drawing.Color.Transparent
        Me.rad_microfone.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rad_microfone.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.rad_microfone.Location = New System.Drawing.Point(11, 20)
        Me.rad_microfone.Name = "rad_microfone"
        Me.rad_microfone.Size = New System.Drawing.Size(86, 20)
        Me.rad_microfone.TabIndex = 0
        Me.rad_microfone.TabStop = True
        Me.rad_microfone.Text = "Microfone "
        Me.rad_microfone.UseVisualStyleBackColor = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "Audio |*.wav"
        '
        'btngravar
        '
        Me.btngravar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btngravar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btngravar.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btngravar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btngravar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btngravar.Location = New System.Drawing.Point(576, 530)
        Me.btngravar.Name = "btngravar"
        Me.btngravar.Size = New System.Drawing.Size(96, 32)
        Me.btngravar.TabIndex = 9
        Me.btngravar.Text = "Gravar"
        Me.btngravar.UseVisualStyleBackColor = True
        '
        'btncancela
        '
        Me.btncancela.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btncancela.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btncancela.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btncancela.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btncancela.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btncancela.Location = New System.Drawing.Point(472, 530)
        Me.btncancela.Name = "btncancela"
        Me.btncancela.Size = New System.Drawing.Size(96, 32)
        Me.btncancela.TabIndex = 8
        Me.btncancela.Text = "Cancelar"
        Me.btncancela.UseVisualStyleBackColor = True
        '
        'btnlicenca
        '
        Me.btnlicenca.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnlicenca.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnlicenca.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnlicenca.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.btnlicenca.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnlicenca.Location = New System.Drawing.Point(10, 530)
        Me.btnlicenca.Name = "btnlicenca"
        Me.btnlicenca.Size = New System.Drawing.Size(96, 32)
        Me.btnlicenca.TabIndex = 7
        Me.btnlicenca.Text = "Licenças"
        Me.btnlicenca.UseVisualStyleBackColor = True
        Me.btnlicenca.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkIntegraHost)
        Me.GroupBox1.Controls.Add(Me.txtPortaPowerDialing)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.GroupBox1.Location = New System.Drawing.Point(287, 130)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(385, 89)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Kit de Integração"
        Me.GroupBox1.Visible = False
        '
        'chkIntegraHost
        '
        Me.chkIntegraHost.AutoSize = True
        Me.chkIntegraHost.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIntegraHost.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkIntegraHost.Location = New System.Drawing.Point(12, 26)
        Me.chkIntegraHost.Name = "chkIntegraHost"
        Me.chkIntegraHost.Size = New System.Drawing.Size(185, 20)
        Me.chkIntegraHost.TabIndex = 0
        Me.chkIntegraHost.Text = "Usar HOST para Integração"
        Me.chkIntegraHost.UseVisualStyleBackColor = True
        '
        'txtPortaPowerDialing
        '
        Me.txtPortaPowerDialing.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPortaPowerDialing.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.txtPortaPowerDialing.Location = New System.Drawing.Point(126, 52)
        Me.txtPortaPowerDialing.MaxLength = 100
        Me.txtPortaPowerDialing.Name = "txtPortaPowerDialing"
        Me.txtPortaPowerDialing.Size = New System.Drawing.Size(42, 23)
        Me.txtPortaPowerDialing.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.Label5.Location = New System.Drawing.Point(9, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(103, 16)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Porta Integração"
        '
        'chkNAudio
        '
        Me.chkNAudio.AutoSize = True
        Me.chkNAudio.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.chkNAudio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkNAudio.Location = New System.Drawing.Point(589, 25)
        Me.chkNAudio.Name = "chkNAudio"
        Me.chkNAudio.Size = New System.Drawing.Size(67, 20)
        Me.chkNAudio.TabIndex = 4
        Me.chkNAudio.Text = "NAudio"
        Me.chkNAudio.UseVisualStyleBackColor = True
        '
        'chkAtivarLOG
        '
        Me.chkAtivarLOG.AutoSize = True
        Me.chkAtivarLOG.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.chkAtivarLOG.ForeColor = System.Drawing.Color.FromArgb(CType(CType(95, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(114, Byte), Integer))
        Me.chkAtivarLOG.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkAtivarLOG.Location = New System.Drawing.Point(589, 49)
        Me.chkAtivarLOG.Name = "chkAtivarLOG"
        Me.chkAtivarLOG.Size = New System.Drawing.Size(47, 20)
        Me.chkAtivarLOG.TabIndex = 18
        Me.chkAtivarLOG.Text = "Log"
        Me.chkAtivarLOG.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkAtivarLOG.UseVisualStyleBackColor = True
        '
        'frmParametros
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 571)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnlicenca)
        Me.Controls.Add(Me.btncancela)
        Me.Controls.Add(Me.leabParametros)
        Me.Controls.Add(Me.fraAudio)
        Me.Controls.Add(Me.Refphoenix)
        Me.Controls.Add(Me.fraPABX)
        Me.Controls.Add(Me.fraTransferenciaTela)
        Me.Controls.Add(Me.fraServidorPhoenix)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btngravar)
        Me.Controls.Add(Me.rot_telausuario)
        Me.Controls.Add(Me.Dispgravaçao)
        Me.Controls.Add(Me.rot_nivelgrav)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmParametros"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Parâmetros Cliente LanmeZo"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraServidorPhoenix.ResumeLayout(False)
        Me.fraServidorPhoenix.PerformLayout()
        Me.fraTransferenciaTela.ResumeLayout(False)
        Me.fraTransferenciaTela.PerformLayout()
        Me.fraPABX.ResumeLayout(False)
        Me.fraPABX.PerformLayout()
        Me.Refphoenix.ResumeLayout(False)
        Me.Refphoenix.PerformLayout()
        Me.fraAudio.ResumeLayout(False)
        Me.fraAudio.PerformLayout()
        Me.Dispgravaçao.ResumeLayout(False)
        Me.Dispgravaçao.PerformLayout()
        Me.rot_telausuario.ResumeLayout(False)
        Me.rot_telausuario.PerformLayout()
        Me.rot_nivelgrav.ResumeLayout(False)
        Me.rot_nivelgrav.PerformLayout()
        CType(Me.sldGravacao, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents fraServidorPhoenix As System.Windows.Forms.GroupBox
    Friend WithEvents leab_serv As System.Windows.Forms.Label
    Friend WithEvents txtPortaPhoenixServer As System.Windows.Forms.TextBox
    Friend WithEvents txtIPPhoenixServer As System.Windows.Forms.TextBox
    Friend WithEvents leabPort As System.Windows.Forms.Label
    Friend WithEvents fraTransferenciaTela As System.Windows.Forms.GroupBox
    Friend WithEvents TxtPorta As System.Windows.Forms.Label
    Friend WithEvents Rad_txt As System.Windows.Forms.RadioButton
    Friend WithEvents Rad_url As System.Windows.Forms.RadioButton
    Friend WithEvents Rad_tcpip As System.Windows.Forms.RadioButton
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents txtPortaIntegracao As System.Windows.Forms.TextBox
    Friend WithEvents fraPABX As System.Windows.Forms.GroupBox
    Friend WithEvents txtRamal As System.Windows.Forms.TextBox
    Friend WithEvents ramal As System.Windows.Forms.Label
    Friend WithEvents Captura As System.Windows.Forms.Label
    Friend WithEvents Retenção As System.Windows.Forms.Label
    Friend WithEvents txtRetencao As System.Windows.Forms.TextBox
    Friend WithEvents txtCaptura As System.Windows.Forms.TextBox
    Friend WithEvents Externa As System.Windows.Forms.Label
    Friend WithEvents Aguardarlin As System.Windows.Forms.Label
    Friend WithEvents txtTmpLinha As System.Windows.Forms.TextBox
    Friend WithEvents txtLinhaExterna As System.Windows.Forms.TextBox
    Friend WithEvents chkRota As System.Windows.Forms.CheckBox
    Friend WithEvents txtRota As System.Windows.Forms.TextBox
    Friend WithEvents Rota As System.Windows.Forms.Label
    Friend WithEvents Refphoenix As System.Windows.Forms.GroupBox
    Friend WithEvents chkSenhaPABX As System.Windows.Forms.CheckBox
    Friend WithEvents chkAtendimentoAutomatico As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlertaFilaEspera As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrimeiroPlano As System.Windows.Forms.CheckBox
    Friend WithEvents chkSempreVisivel As System.Windows.Forms.CheckBox
    Friend WithEvents lblSenhaPABX As System.Windows.Forms.Label
    Friend WithEvents txtSenhaPABX As System.Windows.Forms.TextBox
    Friend WithEvents fraAudio As System.Windows.Forms.GroupBox
    Friend WithEvents rad_placasom As System.Windows.Forms.RadioButton
    Friend WithEvents rad_autofalanteinterno As System.Windows.Forms.RadioButton
    Friend WithEvents txtWav As System.Windows.Forms.TextBox
    Friend WithEvents Arqwav As System.Windows.Forms.Label
    Friend WithEvents cmdArquivoAudio As System.Windows.Forms.Button
    Friend WithEvents Dispgravaçao As System.Windows.Forms.GroupBox
    Friend WithEvents dspaudio As System.Windows.Forms.ComboBox
    Friend WithEvents lbloperpadrao As System.Windows.Forms.Label
    Friend WithEvents lbldddlocal As System.Windows.Forms.Label
    Friend WithEvents verscliente As System.Windows.Forms.Label
    Friend WithEvents leabParametros As System.Windows.Forms.Label
    Friend WithEvents chk_solicperm As System.Windows.Forms.CheckBox
    Friend WithEvents chk_bloqueiocaptura As System.Windows.Forms.CheckBox
    Friend WithEvents rot_telausuario As System.Windows.Forms.GroupBox
    Friend WithEvents rot_nivelgrav As System.Windows.Forms.GroupBox
    Friend WithEvents rad_Linhaentr As System.Windows.Forms.RadioButton
    Friend WithEvents rad_microfone As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents sldGravacao As System.Windows.Forms.TrackBar
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chk_telaagendah As System.Windows.Forms.RadioButton
    Friend WithEvents chk_telaagendav As System.Windows.Forms.RadioButton
    Friend WithEvents chk_telapadrão As System.Windows.Forms.RadioButton
    Friend WithEvents chkretornoligacao As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_pausaLogin As System.Windows.Forms.CheckBox
    Friend WithEvents txtSenhaBANCO As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtModuloWEB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkPopUP As System.Windows.Forms.CheckBox
    Friend WithEvents btngravar As System.Windows.Forms.Button
    Friend WithEvents btncancela As System.Windows.Forms.Button
    Friend WithEvents chkPosicaoTela As System.Windows.Forms.CheckBox
    Friend WithEvents chkQualificar As System.Windows.Forms.CheckBox
    Friend WithEvents chkPowerDialing As System.Windows.Forms.CheckBox
    Friend WithEvents Chk_bloqueotransfer As System.Windows.Forms.CheckBox
    Friend WithEvents chkQualificarFechar As System.Windows.Forms.CheckBox
    Friend WithEvents chkQualificarInternas As System.Windows.Forms.CheckBox
    Friend WithEvents btnlicenca As System.Windows.Forms.Button
    Friend WithEvents chkAudioWindows As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkIntegraHost As System.Windows.Forms.CheckBox
    Friend WithEvents txtPortaPowerDialing As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkNAudio As System.Windows.Forms.CheckBox
    Friend WithEvents chkAtivarLOG As System.Windows.Forms.CheckBox
End Class
