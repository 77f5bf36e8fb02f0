<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChat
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
        Me.components = New System.ComponentModel.Container
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChat))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.lsvAgente = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.txtReceber = New System.Windows.Forms.TextBox
        Me.cmdNao = New System.Windows.Forms.Button
        Me.CmdSim = New System.Windows.Forms.Button
        Me.lblPausa = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.txtEnviar = New System.Windows.Forms.TextBox
        Me.tmrAtualizaTela = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lsvAgente)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(773, 340)
        Me.SplitContainer1.SplitterDistance = 224
        Me.SplitContainer1.TabIndex = 0
        '
        'lsvAgente
        '
        Me.lsvAgente.CheckBoxes = True
        Me.lsvAgente.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.lsvAgente.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lsvAgente.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lsvAgente.FullRowSelect = True
        Me.lsvAgente.GridLines = True
        ListViewItem2.StateImageIndex = 0
        Me.lsvAgente.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem2})
        Me.lsvAgente.Location = New System.Drawing.Point(0, 0)
        Me.lsvAgente.Name = "lsvAgente"
        Me.lsvAgente.Size = New System.Drawing.Size(224, 340)
        Me.lsvAgente.TabIndex = 1
        Me.lsvAgente.UseCompatibleStateImageBehavior = False
        Me.lsvAgente.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Agente"
        Me.ColumnHeader1.Width = 128
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Estado"
        Me.ColumnHeader2.Width = 69
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.txtReceber)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.cmdNao)
        Me.SplitContainer2.Panel2.Controls.Add(Me.CmdSim)
        Me.SplitContainer2.Panel2.Controls.Add(Me.lblPausa)
        Me.SplitContainer2.Panel2.Controls.Add(Me.Button1)
        Me.SplitContainer2.Panel2.Controls.Add(Me.txtEnviar)
        Me.SplitContainer2.Size = New System.Drawing.Size(545, 340)
        Me.SplitContainer2.SplitterDistance = 243
        Me.SplitContainer2.TabIndex = 0
        '
        'txtReceber
        '
        Me.txtReceber.BackColor = System.Drawing.SystemColors.Info
        Me.txtReceber.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtReceber.Location = New System.Drawing.Point(0, 0)
        Me.txtReceber.Multiline = True
        Me.txtReceber.Name = "txtReceber"
        Me.txtReceber.ReadOnly = True
        Me.txtReceber.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtReceber.Size = New System.Drawing.Size(545, 243)
        Me.txtReceber.TabIndex = 0
        '
        'cmdNao
        '
        Me.cmdNao.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNao.Location = New System.Drawing.Point(275, 62)
        Me.cmdNao.Name = "cmdNao"
        Me.cmdNao.Size = New System.Drawing.Size(75, 23)
        Me.cmdNao.TabIndex = 5
        Me.cmdNao.Text = "&Não"
        Me.cmdNao.UseVisualStyleBackColor = True
        Me.cmdNao.Visible = False
        '
        'CmdSim
        '
        Me.CmdSim.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdSim.Location = New System.Drawing.Point(194, 62)
        Me.CmdSim.Name = "CmdSim"
        Me.CmdSim.Size = New System.Drawing.Size(75, 23)
        Me.CmdSim.TabIndex = 4
        Me.CmdSim.Text = "&Sim"
        Me.CmdSim.UseVisualStyleBackColor = True
        Me.CmdSim.Visible = False
        '
        'lblPausa
        '
        Me.lblPausa.AutoSize = True
        Me.lblPausa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPausa.ForeColor = System.Drawing.Color.Blue
        Me.lblPausa.Location = New System.Drawing.Point(12, 67)
        Me.lblPausa.Name = "lblPausa"
        Me.lblPausa.Size = New System.Drawing.Size(150, 13)
        Me.lblPausa.TabIndex = 3
        Me.lblPausa.Text = "Liberar Pausa Produtiva?"
        Me.lblPausa.Visible = False
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(467, 62)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "&Sair"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtEnviar
        '
        Me.txtEnviar.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtEnviar.Location = New System.Drawing.Point(0, 3)
        Me.txtEnviar.Multiline = True
        Me.txtEnviar.Name = "txtEnviar"
        Me.txtEnviar.Size = New System.Drawing.Size(545, 57)
        Me.txtEnviar.TabIndex = 1
        '
        'tmrAtualizaTela
        '
        Me.tmrAtualizaTela.Enabled = True
        Me.tmrAtualizaTela.Interval = 2000
        '
        'frmChat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(773, 340)
        Me.Controls.Add(Me.SplitContainer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChat"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LanmeZo Cliente Chat"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tmrAtualizaTela As System.Windows.Forms.Timer
    Friend WithEvents lsvAgente As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtEnviar As System.Windows.Forms.TextBox
    Friend WithEvents txtReceber As System.Windows.Forms.TextBox
    Friend WithEvents cmdNao As System.Windows.Forms.Button
    Friend WithEvents CmdSim As System.Windows.Forms.Button
    Friend WithEvents lblPausa As System.Windows.Forms.Label
End Class
