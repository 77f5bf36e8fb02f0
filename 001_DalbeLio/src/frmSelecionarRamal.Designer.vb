<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelecionarRamal
    Inherits System.Windows.Forms.Form

    'Descartar substituições de formulário para limpar a lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Exigido pelo Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Pode ser modificado usando o Windows Form Designer.  
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
            Dim ListViewItem2 As System.Windows.Forms.ListViewItem
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelecionarRamal))
            ListViewItem2 = New System.Windows.Forms.ListViewItem("")
            Me.lblMensagem = New System.Windows.Forms.Label
            Me.lsvRamal = New System.Windows.Forms.ListView
            Me.Desc1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
            Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
            Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
            Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
            Me.picIcone = New System.Windows.Forms.PictureBox
            Me.lsvAgente = New System.Windows.Forms.ListView
            Me.desc = New System.Windows.Forms.ColumnHeader
            Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
            Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
            Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
            Me.txtDestino = New System.Windows.Forms.TextBox
            Me.LblSair = New System.Windows.Forms.Label
            Me.lblDiscar = New System.Windows.Forms.Label
            Me.cmdSair = New System.Windows.Forms.Button
            Me.cmdOK = New System.Windows.Forms.Button
            Me.tmrAtualizaTela = New System.Windows.Forms.Timer(Me.components)
            CType(Me.picIcone, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'lblMensagem
            '
            Me.lblMensagem.BackColor = System.Drawing.Color.Transparent
            Me.lblMensagem.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            Me.lblMensagem.Font = New System.Drawing.Font("Verdana", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblMensagem.ForeColor = System.Drawing.Color.DarkRed
            Me.lblMensagem.Location = New System.Drawing.Point(79, 17)
            Me.lblMensagem.Name = "lblMensagem"
            Me.lblMensagem.Size = New System.Drawing.Size(568, 53)
            Me.lblMensagem.TabIndex = 4
            Me.lblMensagem.Text = "lbl Mensagem"
            Me.lblMensagem.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'lsvRamal
            '
            Me.lsvRamal.Activation = System.Windows.Forms.ItemActivation.OneClick
            Me.lsvRamal.Alignment = System.Windows.Forms.ListViewAlignment.Default
            Me.lsvRamal.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Desc1, Me.ColumnHeader4, Me.ColumnHeader5})
            Me.lsvRamal.Cursor = System.Windows.Forms.Cursors.Hand
            Me.lsvRamal.FullRowSelect = True
            Me.lsvRamal.GridLines = True
            Me.lsvRamal.HotTracking = True
            Me.lsvRamal.HoverSelection = True
            Me.lsvRamal.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
            Me.lsvRamal.LabelEdit = True
            Me.lsvRamal.LargeImageList = Me.ImageList1
            Me.lsvRamal.Location = New System.Drawing.Point(340, 73)
            Me.lsvRamal.Name = "lsvRamal"
            Me.lsvRamal.Size = New System.Drawing.Size(307, 268)
            Me.lsvRamal.SmallImageList = Me.ImageList1
            Me.lsvRamal.Sorting = System.Windows.Forms.SortOrder.Ascending
            Me.lsvRamal.TabIndex = 1
            Me.lsvRamal.UseCompatibleStateImageBehavior = False
            Me.lsvRamal.View = System.Windows.Forms.View.Details
            '
            'Desc1
            '
            Me.Desc1.Text = ""
            Me.Desc1.Width = 100
            '
            'ColumnHeader4
            '
            Me.ColumnHeader4.Text = ""
            Me.ColumnHeader4.Width = 105
            '
            'ColumnHeader5
            '
            Me.ColumnHeader5.Text = ""
            Me.ColumnHeader5.Width = 97
            '
            'ImageList1
            '
            Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
            Me.ImageList1.Images.SetKeyName(0, "icon1")
            Me.ImageList1.Images.SetKeyName(1, "icon2")
            '
            'picIcone
            '
            Me.picIcone.Image = CType(resources.GetObject("picIcone.Image"), System.Drawing.Image)
            Me.picIcone.Location = New System.Drawing.Point(17, 17)
            Me.picIcone.Name = "picIcone"
            Me.picIcone.Size = New System.Drawing.Size(24, 24)
            Me.picIcone.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
            Me.picIcone.TabIndex = 2
            Me.picIcone.TabStop = False
            '
            'lsvAgente
            '
            Me.lsvAgente.Activation = System.Windows.Forms.ItemActivation.OneClick
            Me.lsvAgente.Alignment = System.Windows.Forms.ListViewAlignment.Default
            Me.lsvAgente.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.desc, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
            Me.lsvAgente.Cursor = System.Windows.Forms.Cursors.Hand
            Me.lsvAgente.FullRowSelect = True
            Me.lsvAgente.GridLines = True
            Me.lsvAgente.HotTracking = True
            Me.lsvAgente.HoverSelection = True
            Me.lsvAgente.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem2})
            Me.lsvAgente.LargeImageList = Me.ImageList1
            Me.lsvAgente.Location = New System.Drawing.Point(17, 73)
            Me.lsvAgente.MultiSelect = False
            Me.lsvAgente.Name = "lsvAgente"
            Me.lsvAgente.Size = New System.Drawing.Size(317, 268)
            Me.lsvAgente.SmallImageList = Me.ImageList1
            Me.lsvAgente.Sorting = System.Windows.Forms.SortOrder.Ascending
            Me.lsvAgente.TabIndex = 0
            Me.lsvAgente.UseCompatibleStateImageBehavior = False
            Me.lsvAgente.View = System.Windows.Forms.View.Details
            '
            'desc
            '
            Me.desc.Text = ""
            Me.desc.Width = 101
            '
            'ColumnHeader1
            '
            Me.ColumnHeader1.Text = ""
            Me.ColumnHeader1.Width = 54
            '
            'ColumnHeader2
            '
            Me.ColumnHeader2.Text = ""
            Me.ColumnHeader2.Width = 53
            '
            'ColumnHeader3
            '
            Me.ColumnHeader3.Text = ""
            Me.ColumnHeader3.Width = 102
            '
            'txtDestino
            '
            Me.txtDestino.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.txtDestino.Location = New System.Drawing.Point(504, 346)
            Me.txtDestino.Name = "txtDestino"
            Me.txtDestino.Size = New System.Drawing.Size(44, 20)
            Me.txtDestino.TabIndex = 1
            '
            'LblSair
            '
            Me.LblSair.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.LblSair.AutoSize = True
            Me.LblSair.Location = New System.Drawing.Point(55, 349)
            Me.LblSair.Name = "LblSair"
            Me.LblSair.Size = New System.Drawing.Size(25, 13)
            Me.LblSair.TabIndex = 3
            Me.LblSair.Text = "Sair"
            '
            'lblDiscar
            '
            Me.lblDiscar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.lblDiscar.AutoSize = True
            Me.lblDiscar.Location = New System.Drawing.Point(605, 349)
            Me.lblDiscar.Name = "lblDiscar"
            Me.lblDiscar.Size = New System.Drawing.Size(37, 13)
            Me.lblDiscar.TabIndex = 5
            Me.lblDiscar.Text = "Discar"
            '
            'cmdSair
            '
            Me.cmdSair.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.cmdSair.BackgroundImage = CType(resources.GetObject("cmdSair.BackgroundImage"), System.Drawing.Image)
            Me.cmdSair.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.cmdSair.Location = New System.Drawing.Point(17, 342)
            Me.cmdSair.Name = "cmdSair"
            Me.cmdSair.Size = New System.Drawing.Size(32, 27)
            Me.cmdSair.TabIndex = 7
            Me.cmdSair.UseVisualStyleBackColor = True
            '
            'cmdOK
            '
            Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.cmdOK.BackgroundImage = CType(resources.GetObject("cmdOK.BackgroundImage"), System.Drawing.Image)
            Me.cmdOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.cmdOK.Location = New System.Drawing.Point(568, 343)
            Me.cmdOK.Name = "cmdOK"
            Me.cmdOK.Size = New System.Drawing.Size(31, 25)
            Me.cmdOK.TabIndex = 8
            Me.cmdOK.UseVisualStyleBackColor = True
            '
            'tmrAtualizaTela
            '
            Me.tmrAtualizaTela.Enabled = True
            Me.tmrAtualizaTela.Interval = 1500
            '
            'frmSelecionarRamal
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(652, 372)
            Me.Controls.Add(Me.lsvAgente)
            Me.Controls.Add(Me.lsvRamal)
            Me.Controls.Add(Me.picIcone)
            Me.Controls.Add(Me.lblMensagem)
            Me.Controls.Add(Me.cmdOK)
            Me.Controls.Add(Me.cmdSair)
            Me.Controls.Add(Me.lblDiscar)
            Me.Controls.Add(Me.LblSair)
            Me.Controls.Add(Me.txtDestino)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Name = "frmSelecionarRamal"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "SelecionarRamal"
            Me.TopMost = True
            CType(Me.picIcone, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

    End Sub
    Friend WithEvents txtDestino As System.Windows.Forms.TextBox
    Friend WithEvents picIcone As System.Windows.Forms.PictureBox
    Friend WithEvents LblSair As System.Windows.Forms.Label
    Friend WithEvents lblMensagem As System.Windows.Forms.Label
    Friend WithEvents lblDiscar As System.Windows.Forms.Label
    Friend WithEvents cmdSair As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lsvRamal As System.Windows.Forms.ListView
    Friend WithEvents lsvAgente As System.Windows.Forms.ListView
    Friend WithEvents desc As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Desc1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tmrAtualizaTela As System.Windows.Forms.Timer
End Class
