Partial Class frmPrincipal
    Inherits System.Windows.Forms.Form

    Friend WithEvents grteclado As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents toolRetencao As System.Windows.Forms.ToolStripButton
    Friend WithEvents Toolregistrar_ligacao As System.Windows.Forms.ToolStripButton
    Friend WithEvents Toolapoiosupervisor As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolPausaProdutiva As System.Windows.Forms.ToolStripButton
    Friend WithEvents Toolcaptura As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents toolGancho As System.Windows.Forms.ToolStripButton
    Friend WithEvents Tooldesligar As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAtendimentos As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolAgendaInterna As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolConferencia As System.Windows.Forms.ToolStripButton
    Friend WithEvents grmsg As System.Windows.Forms.GroupBox
    Friend WithEvents lbldata As System.Windows.Forms.Label
    Friend WithEvents lblgrupo As System.Windows.Forms.Label
    Friend WithEvents grferramenta As System.Windows.Forms.GroupBox
    Friend WithEvents btnsinalizacao As System.Windows.Forms.Button
    Friend WithEvents btnsenha As System.Windows.Forms.Button
    Friend WithEvents btnconfiguracao As System.Windows.Forms.Button
    Friend WithEvents btnsair As System.Windows.Forms.Button
    Friend WithEvents gropcoes As System.Windows.Forms.GroupBox
    Friend WithEvents btnInformacao As System.Windows.Forms.Button
    Friend WithEvents btnajuda As System.Windows.Forms.Button
    Friend WithEvents btnabandonadas As System.Windows.Forms.Button
    Friend WithEvents grtelefone As System.Windows.Forms.GroupBox
    Friend WithEvents txtAssinante As System.Windows.Forms.TextBox
    Friend WithEvents lblCodAtendimento As System.Windows.Forms.Label
    Friend WithEvents lbltelefone1 As System.Windows.Forms.Label
    Friend WithEvents lblatendimento As System.Windows.Forms.Label
    Friend WithEvents lblservico0 As System.Windows.Forms.Label
    Friend WithEvents lblnome1 As System.Windows.Forms.Label
    Friend WithEvents lblServico As System.Windows.Forms.Label
    Friend WithEvents txtnome As System.Windows.Forms.TextBox
    Friend WithEvents grestadoramal As System.Windows.Forms.GroupBox
    Friend WithEvents lblLigEspera As System.Windows.Forms.Label
    Friend WithEvents lblTempoEspera As System.Windows.Forms.Label
    Friend WithEvents lblEstadoAgente As System.Windows.Forms.Label
    Friend WithEvents lblTempo As System.Windows.Forms.Label
    Friend WithEvents lblTempoEstado As System.Windows.Forms.Label
    Friend WithEvents lblMensagem As System.Windows.Forms.Label
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lblversao1 As System.Windows.Forms.Label
    Friend WithEvents TimerRelogio As System.Windows.Forms.Timer
    Friend WithEvents txtTelefone As System.Windows.Forms.TextBox
    Friend WithEvents tmrBeep As System.Windows.Forms.Timer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tmrEspera As System.Windows.Forms.Timer

    'Exigido pelo Windows Form Designer: cria e dispõe cada controle declarado nesta classe.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grestadoramal = New System.Windows.Forms.GroupBox()
        Me.lblMensagem = New System.Windows.Forms.Label()
        Me.lblEstadoAgente = New System.Windows.Forms.Label()
        Me.lblTempo = New System.Windows.Forms.Label()
        Me.lblTempoEstado = New System.Windows.Forms.Label()
        Me.lblLigEspera = New System.Windows.Forms.Label()
        Me.lblTempoEspera = New System.Windows.Forms.Label()
        Me.grtelefone = New System.Windows.Forms.GroupBox()
        Me.lbltelefone1 = New System.Windows.Forms.Label()
        Me.txtAssinante = New System.Windows.Forms.TextBox()
        Me.lblnome1 = New System.Windows.Forms.Label()
        Me.txtnome = New System.Windows.Forms.TextBox()
        Me.lblservico0 = New System.Windows.Forms.Label()
        Me.lblServico = New System.Windows.Forms.Label()
        Me.lblatendimento = New System.Windows.Forms.Label()
        Me.lblCodAtendimento = New System.Windows.Forms.Label()
        Me.grteclado = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.toolGancho = New System.Windows.Forms.ToolStripButton()
        Me.Tooldesligar = New System.Windows.Forms.ToolStripButton()
        Me.toolAtendimentos = New System.Windows.Forms.ToolStripButton()
        Me.toolAgendaInterna = New System.Windows.Forms.ToolStripButton()
        Me.toolConferencia = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.toolRetencao = New System.Windows.Forms.ToolStripButton()
        Me.Toolregistrar_ligacao = New System.Windows.Forms.ToolStripButton()
        Me.Toolapoiosupervisor = New System.Windows.Forms.ToolStripButton()
        Me.toolPausaProdutiva = New System.Windows.Forms.ToolStripButton()
        Me.Toolcaptura = New System.Windows.Forms.ToolStripButton()
        Me.gropcoes = New System.Windows.Forms.GroupBox()
        Me.btnInformacao = New System.Windows.Forms.Button()
        Me.btnajuda = New System.Windows.Forms.Button()
        Me.btnabandonadas = New System.Windows.Forms.Button()
        Me.btnagenda = New System.Windows.Forms.Button()
        Me.btnkanban = New System.Windows.Forms.Button()
        Me.btnchat = New System.Windows.Forms.Button()
        Me.lblPerdas = New System.Windows.Forms.Label()
        Me.lblAgenda = New System.Windows.Forms.Label()
        Me.grferramenta = New System.Windows.Forms.GroupBox()
        Me.btnsinalizacao = New System.Windows.Forms.Button()
        Me.btnsenha = New System.Windows.Forms.Button()
        Me.btnconfiguracao = New System.Windows.Forms.Button()
        Me.btnsair = New System.Windows.Forms.Button()
        Me.grmsg = New System.Windows.Forms.GroupBox()
        Me.lbldata = New System.Windows.Forms.Label()
        Me.lblgrupo = New System.Windows.Forms.Label()
        Me.lblversao1 = New System.Windows.Forms.Label()
        Me.lblRetorno = New System.Windows.Forms.Label()
        Me.txtTelefone = New System.Windows.Forms.TextBox()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerRelogio = New System.Windows.Forms.Timer(Me.components)
        Me.Hora_data = New System.Windows.Forms.Timer(Me.components)
        Me.tmrBeep = New System.Windows.Forms.Timer(Me.components)
        Me.tmrEspera = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'ImageList2: as imagens que o código troca nos botões (marcadores em branco)
        '
        Me.ImageList2.ImageSize = New System.Drawing.Size(24, 24)
        For Each strChave As String In New String() {"atender_normal", "atender_press", "pausa_press", "espera_normal", "espera_press", "supervisor_normal", "supervisor_acionado", "perdas_normal", "perdas_alerta", "discautomatica_normal", "discautomatica_press", "comsom_normal", "semsom_normal"}
            Me.ImageList2.Images.Add(strChave, New System.Drawing.Bitmap(24, 24))
        Next
        '
        'grestadoramal
        '
        Me.grestadoramal.Location = New System.Drawing.Point(2, 0)
        Me.grestadoramal.Size = New System.Drawing.Size(400, 92)
        Me.grestadoramal.Name = "grestadoramal"
        Me.grestadoramal.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMensagem, Me.lblEstadoAgente, Me.lblTempo, Me.lblTempoEstado, Me.lblLigEspera, Me.lblTempoEspera})
        Me.lblMensagem.Location = New System.Drawing.Point(6, 12)
        Me.lblMensagem.Size = New System.Drawing.Size(388, 30)
        Me.lblMensagem.Name = "lblMensagem"
        Me.lblMensagem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMensagem.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblEstadoAgente.Location = New System.Drawing.Point(6, 46)
        Me.lblEstadoAgente.Size = New System.Drawing.Size(250, 18)
        Me.lblEstadoAgente.Name = "lblEstadoAgente"
        Me.lblTempo.Location = New System.Drawing.Point(262, 46)
        Me.lblTempo.Size = New System.Drawing.Size(60, 18)
        Me.lblTempo.Name = "lblTempo"
        Me.lblTempoEstado.Location = New System.Drawing.Point(326, 46)
        Me.lblTempoEstado.Size = New System.Drawing.Size(68, 18)
        Me.lblTempoEstado.Name = "lblTempoEstado"
        Me.lblLigEspera.Location = New System.Drawing.Point(6, 68)
        Me.lblLigEspera.Size = New System.Drawing.Size(250, 18)
        Me.lblLigEspera.Name = "lblLigEspera"
        Me.lblTempoEspera.Location = New System.Drawing.Point(262, 68)
        Me.lblTempoEspera.Size = New System.Drawing.Size(132, 18)
        Me.lblTempoEspera.Name = "lblTempoEspera"
        '
        'grtelefone
        '
        Me.grtelefone.Location = New System.Drawing.Point(2, 92)
        Me.grtelefone.Size = New System.Drawing.Size(400, 131)
        Me.grtelefone.Name = "grtelefone"
        Me.grtelefone.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbltelefone1, Me.txtAssinante, Me.lblnome1, Me.txtnome, Me.lblservico0, Me.lblServico, Me.lblatendimento, Me.lblCodAtendimento})
        Me.lbltelefone1.Location = New System.Drawing.Point(6, 18)
        Me.lbltelefone1.Size = New System.Drawing.Size(90, 18)
        Me.lbltelefone1.Name = "lbltelefone1"
        Me.txtAssinante.Location = New System.Drawing.Point(100, 15)
        Me.txtAssinante.Size = New System.Drawing.Size(200, 20)
        Me.txtAssinante.Name = "txtAssinante"
        Me.txtAssinante.Tag = ""
        Me.lblnome1.Location = New System.Drawing.Point(6, 46)
        Me.lblnome1.Size = New System.Drawing.Size(90, 18)
        Me.lblnome1.Name = "lblnome1"
        Me.txtnome.Location = New System.Drawing.Point(100, 43)
        Me.txtnome.Size = New System.Drawing.Size(294, 20)
        Me.txtnome.Name = "txtnome"
        Me.lblservico0.Location = New System.Drawing.Point(6, 74)
        Me.lblservico0.Size = New System.Drawing.Size(90, 18)
        Me.lblservico0.Name = "lblservico0"
        Me.lblServico.Location = New System.Drawing.Point(100, 74)
        Me.lblServico.Size = New System.Drawing.Size(294, 18)
        Me.lblServico.Name = "lblServico"
        Me.lblatendimento.Location = New System.Drawing.Point(6, 102)
        Me.lblatendimento.Size = New System.Drawing.Size(90, 18)
        Me.lblatendimento.Name = "lblatendimento"
        Me.lblCodAtendimento.Location = New System.Drawing.Point(100, 102)
        Me.lblCodAtendimento.Size = New System.Drawing.Size(150, 18)
        Me.lblCodAtendimento.Name = "lblCodAtendimento"
        '
        'grteclado: as duas barras de botões do telefone
        '
        Me.grteclado.Location = New System.Drawing.Point(2, 223)
        Me.grteclado.Size = New System.Drawing.Size(400, 90)
        Me.grteclado.Name = "grteclado"
        Me.grteclado.Controls.AddRange(New System.Windows.Forms.Control() {Me.ToolStrip1, Me.ToolStrip2})
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Location = New System.Drawing.Point(4, 16)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolGancho, Me.Tooldesligar, Me.toolAtendimentos, Me.toolAgendaInterna, Me.toolConferencia})
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip2.Location = New System.Drawing.Point(4, 52)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolRetencao, Me.Toolregistrar_ligacao, Me.Toolapoiosupervisor, Me.toolPausaProdutiva, Me.Toolcaptura})
        Me.toolGancho.Name = "toolGancho"
        Me.toolGancho.Image = Me.ImageList2.Images("atender_normal")
        Me.toolGancho.Tag = "Atende"
        Me.Tooldesligar.Name = "Tooldesligar"
        Me.Tooldesligar.Text = "Desligar"
        Me.toolAtendimentos.Name = "toolAtendimentos"
        Me.toolAtendimentos.Text = "Discar"
        Me.toolAgendaInterna.Name = "toolAgendaInterna"
        Me.toolAgendaInterna.Text = "Transferir"
        Me.toolConferencia.Name = "toolConferencia"
        Me.toolConferencia.Text = "Conferência"
        Me.toolConferencia.Tag = "Conferencia"
        Me.toolRetencao.Name = "toolRetencao"
        Me.toolRetencao.Image = Me.ImageList2.Images("espera_normal")
        Me.toolRetencao.Tag = ""
        Me.Toolregistrar_ligacao.Name = "Toolregistrar_ligacao"
        Me.Toolregistrar_ligacao.Text = "Gravar"
        Me.Toolregistrar_ligacao.Tag = "Gravação"
        Me.Toolapoiosupervisor.Name = "Toolapoiosupervisor"
        Me.Toolapoiosupervisor.Image = Me.ImageList2.Images("supervisor_normal")
        Me.toolPausaProdutiva.Name = "toolPausaProdutiva"
        Me.toolPausaProdutiva.Text = "Pausa"
        Me.Toolcaptura.Name = "Toolcaptura"
        Me.Toolcaptura.Text = "Captura"
        '
        'gropcoes
        '
        Me.gropcoes.Location = New System.Drawing.Point(2, 313)
        Me.gropcoes.Size = New System.Drawing.Size(400, 50)
        Me.gropcoes.Name = "gropcoes"
        Me.gropcoes.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblPerdas, Me.lblAgenda, Me.btnInformacao, Me.btnajuda, Me.btnabandonadas, Me.btnagenda, Me.btnkanban, Me.btnchat})
        Me.btnInformacao.Location = New System.Drawing.Point(6, 16)
        Me.btnInformacao.Size = New System.Drawing.Size(60, 28)
        Me.btnInformacao.Name = "btnInformacao"
        Me.btnInformacao.Image = Me.ImageList2.Images("discautomatica_normal")
        Me.btnajuda.Location = New System.Drawing.Point(70, 16)
        Me.btnajuda.Size = New System.Drawing.Size(60, 28)
        Me.btnajuda.Name = "btnajuda"
        Me.btnajuda.Text = "Ajuda"
        Me.btnabandonadas.Location = New System.Drawing.Point(134, 16)
        Me.btnabandonadas.Size = New System.Drawing.Size(60, 28)
        Me.btnabandonadas.Name = "btnabandonadas"
        Me.btnabandonadas.Image = Me.ImageList2.Images("perdas_normal")
        Me.btnagenda.Location = New System.Drawing.Point(198, 16)
        Me.btnagenda.Size = New System.Drawing.Size(60, 28)
        Me.btnagenda.Name = "btnagenda"
        Me.btnagenda.Text = "Agenda"
        Me.btnkanban.Location = New System.Drawing.Point(262, 16)
        Me.btnkanban.Size = New System.Drawing.Size(60, 28)
        Me.btnkanban.Name = "btnkanban"
        Me.btnkanban.Text = "Kanban"
        Me.btnchat.Location = New System.Drawing.Point(326, 16)
        Me.btnchat.Size = New System.Drawing.Size(60, 28)
        Me.btnchat.Name = "btnchat"
        Me.btnchat.Text = "Chat"
        Me.lblPerdas.Size = New System.Drawing.Size(18, 14)
        Me.lblPerdas.Name = "lblPerdas"
        Me.lblPerdas.Visible = False
        Me.lblAgenda.Size = New System.Drawing.Size(18, 14)
        Me.lblAgenda.Name = "lblAgenda"
        Me.lblAgenda.Visible = False
        '
        'grferramenta
        '
        Me.grferramenta.Location = New System.Drawing.Point(2, 363)
        Me.grferramenta.Size = New System.Drawing.Size(400, 50)
        Me.grferramenta.Name = "grferramenta"
        Me.grferramenta.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnsinalizacao, Me.btnsenha, Me.btnconfiguracao, Me.btnsair})
        Me.btnsinalizacao.Location = New System.Drawing.Point(6, 16)
        Me.btnsinalizacao.Size = New System.Drawing.Size(90, 28)
        Me.btnsinalizacao.Name = "btnsinalizacao"
        Me.btnsinalizacao.Image = Me.ImageList2.Images("comsom_normal")
        Me.btnsinalizacao.Tag = "sound"
        Me.btnsenha.Location = New System.Drawing.Point(102, 16)
        Me.btnsenha.Size = New System.Drawing.Size(90, 28)
        Me.btnsenha.Name = "btnsenha"
        Me.btnsenha.Text = "Senha"
        Me.btnconfiguracao.Location = New System.Drawing.Point(198, 16)
        Me.btnconfiguracao.Size = New System.Drawing.Size(90, 28)
        Me.btnconfiguracao.Name = "btnconfiguracao"
        Me.btnconfiguracao.Text = "Configuração"
        Me.btnsair.Location = New System.Drawing.Point(294, 16)
        Me.btnsair.Size = New System.Drawing.Size(90, 28)
        Me.btnsair.Name = "btnsair"
        Me.btnsair.Text = "Sair"
        '
        'grmsg
        '
        Me.grmsg.Location = New System.Drawing.Point(2, 413)
        Me.grmsg.Size = New System.Drawing.Size(400, 40)
        Me.grmsg.Name = "grmsg"
        Me.grmsg.Controls.AddRange(New System.Windows.Forms.Control() {Me.lbldata, Me.lblgrupo, Me.lblversao1, Me.lblRetorno})
        Me.lbldata.Location = New System.Drawing.Point(6, 16)
        Me.lbldata.Size = New System.Drawing.Size(130, 18)
        Me.lbldata.Name = "lbldata"
        Me.lblgrupo.Location = New System.Drawing.Point(140, 16)
        Me.lblgrupo.Size = New System.Drawing.Size(170, 18)
        Me.lblgrupo.Name = "lblgrupo"
        Me.lblversao1.Location = New System.Drawing.Point(314, 16)
        Me.lblversao1.Size = New System.Drawing.Size(80, 18)
        Me.lblversao1.Name = "lblversao1"
        Me.lblRetorno.Location = New System.Drawing.Point(300, 0)
        Me.lblRetorno.Size = New System.Drawing.Size(90, 14)
        Me.lblRetorno.Name = "lblRetorno"
        Me.lblRetorno.Visible = False
        '
        'txtTelefone: recebe uma cópia dos pacotes da integração, não é exibido
        '
        Me.txtTelefone.Name = "txtTelefone"
        Me.txtTelefone.Visible = False
        '
        'Timers
        '
        Me.TimerRelogio.Interval = 1000
        Me.TimerRelogio.Tag = ""
        Me.Hora_data.Interval = 1000
        Me.tmrBeep.Interval = 250
        Me.tmrBeep.Tag = "0"
        Me.tmrEspera.Interval = 1000
        Me.tmrEspera.Tag = "0"
        Me.NotifyIcon1.Icon = System.Drawing.SystemIcons.Application
        '
        'frmPrincipal
        '
        Me.ClientSize = New System.Drawing.Size(404, 455)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grestadoramal, Me.grtelefone, Me.grteclado, Me.gropcoes, Me.grferramenta, Me.grmsg, Me.txtTelefone})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmPrincipal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cliente"
        Me.ResumeLayout(False)
    End Sub

End Class
