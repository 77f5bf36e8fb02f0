Public Class frmSelecionarRamal
    ''' <summary>
    ''' Public collection exposed to callers of the form; nothing in this class reads or fills it.
    ''' </summary>
    Public retcolRamais As New Collection
    ''' <summary>
    ''' Set back to False each time EnviaPacoteListaAgentes sends a request; no code in this class
    ''' reads it.
    ''' </summary>
    Dim retboolean As Boolean = False
    Public retcolAgente As New Collection
    Dim bolRetorno As Boolean
    Public colRetorno As New Collection
    Public retDiscar As Boolean = False

    ''' <summary>
    ''' Re-enables toolAgendaInterna on the main form before closing, so the next OK on a new
    ''' instance takes the transfer branch in cmdOK_Click.
    ''' </summary>
    Private Sub cdmSair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSair.Click
        frmPrincipal.toolAgendaInterna.Enabled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Flips the sort direction of whichever list raised the event. sender is a late-bound Object,
    ''' so Sorting is resolved at run time, and ListView sorts by item Text (the first column)
    ''' whichever column header was clicked.
    ''' </summary>
    Private Sub lsvAgente_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lsvAgente.ColumnClick
        If sender.Sorting = SortOrder.Descending Then
            sender.Sorting = SortOrder.Ascending
        Else
            sender.Sorting = SortOrder.Descending
        End If
    End Sub

    ''' <summary>
    ''' Checks the typed destination and, when agents in pause are restricted, its agent row. It
    ''' then either asks the main form for transfer permission or sends the hook packet, depending
    ''' on whether toolAgendaInterna is enabled. Double-click and Enter also reach this method, with
    ''' Nothing arguments.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If txtDestino.Text.Trim <> "" Then
            Dim varPrm As New clsParametros
            ' Dialling one's own extension does nothing, and the form stays open.
            If varPrm.Ramal = txtDestino.Text.Trim Then Exit Sub

            Dim itmAux As ListViewItem
            Dim boolOK As Boolean = True
            ' With AgentePausa on, the destination must match the extension column of an agent row
            ' whose state reads "Livre" and whose pause text contains "Desa", as in "Pausa
            ' Desativada". A number with no agent row leaves boolOK True and goes through.
            If varPrm.AgentePausa = True Then
                For Each itmAux In lsvAgente.Items
                    If txtDestino.Text.Trim = itmAux.SubItems.Item(1).Text Then
                        ' Example: a row showing "Livre" and "Pausa Eventual" gives True And
                        ' False, so boolOK is False and the busy message is shown.
                        boolOK = ((itmAux.SubItems(2).Text = "Livre") And (InStr(itmAux.SubItems(3).Text, "Desa") > 0))
                        Exit For
                    End If
                Next
                If boolOK = False Then MsgBox(SELECIONA_Msg_Ramal_Ocupado, MsgBoxStyle.Exclamation) : Exit Sub


            End If

            frmPrincipal.txtAssinante.Text = txtDestino.Text
            varCliente.Externa = 0 ' força editor 
            ' The enabled tool selects the transfer path. cmdSair sets it True, and an OK with an
            ' empty destination sets it False.
            If frmPrincipal.toolAgendaInterna.Enabled = True Then

                'Monta e Envia o Pacote
                If frmPrincipal.EnviaPacotePermissaoTransferencia(txtDestino.Text) = 1 Then
                    ' The transfer packet is sent only when the permission request returns exactly
                    ' 1.
                    frmPrincipal.EnviaPacoteTransferir(False)
                Else
                    ' On refused permission the form is disposed before the message box appears,
                    ' and Exit Sub skips the Dispose at the end.
                    Me.Dispose()
                    MsgBox(SELECIONA_Msg_MsgBox, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

            Else
                frmPrincipal.EnviaPacoteGanchoRamal(1)

            End If

            Me.Visible = False
        Else
            ' An empty destination sends nothing, but it switches the main form to the hook path
            ' and still closes this form below.
            frmPrincipal.toolAgendaInterna.Enabled = False
        End If

        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Closing by any route disposes the form, so each use needs a fresh instance.
    ''' </summary>
    Private Sub frmSelecionarRamal_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub


    Private Sub frmSelecionarRamal_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Requests both lists as soon as the form loads. The list views stay empty until
    ''' AtualizaListaAgente and AtualizaListaRamal are called with the replies.
    ''' </summary>
    Private Sub frmSelecionarRamal_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call EnviaPacoteListaAgentes()
        Call EnviaPacoteListaRamais()

        Call Idiomaramal()

        lblMensagem.Text = SELECIONA_ROT_lblMensagem


        desc.Text = SELECIONA_ROT_desc
        ColumnHeader1.Text = SELECIONA_ROT_ColumnHeader1
        ColumnHeader2.Text = SELECIONA_ROT_ColumnHeader2
        ColumnHeader3.Text = SELECIONA_ROT_ColumnHeader3

        ' The second list reuses the first two column captions, because it shows the same name and
        ' extension columns.
        ColumnHeader4.Text = SELECIONA_ROT_ColumnHeader1
        ColumnHeader5.Text = SELECIONA_ROT_ColumnHeader2
        Desc1.Text = SELECIONA_ROT_Desc1


        LblSair.Text = SELECIONA_ROT_LblSair
        lblDiscar.Text = SELECIONA_ROT_LblDiscar


        ' AutoPopDelay of 1000 ms hides each tooltip one second after it appears.
        Dim fd As ToolTip = New ToolTip
        'Set up the delays for the ToolTip.
        fd.AutoPopDelay = 1000
        fd.InitialDelay = 150
        fd.ReshowDelay = 250
        '' Force the ToolTip text to be displayed whether Or Not the form Is active.
        fd.ShowAlways = True
        '' Set up the ToolTip text for the Object.
        fd.SetToolTip(cmdOK, SELECIONA_ROT_LblDiscar)
        fd.SetToolTip(cmdSair, SELECIONA_ROT_LblSair)

    End Sub
    ''' <summary>
    ''' Rebuilds lsvRamal from a 1-based packet whose entries start at index 4 in triples:
    ''' extension, name, state. The upper bound Count-2 keeps i+2 within the collection. For
    ''' example, Count 10 gives i = 4 and 7, and the last triple is read from 7, 8 and 9. Rows are
    ''' marked with Tag "@" and then swept.
    ''' </summary>
    Sub AtualizaListaRamal(ByVal colPacote As Collection)
        Dim i As Integer
        Dim itmAux As ListViewItem
        ' TypeName(Nothing) is "Nothing", so a missing packet skips the loop. Every earlier sweep
        ' leaves tags at "", so the sweep below then empties the list.
        If Not TypeName(colPacote) = "Nothing" Then
            For i = 4 To colPacote.Count() - 2 Step 3
                ' Rows are keyed "i" plus the extension, and negative extensions are ignored. Val
                ' returns 0 for text that is not numeric, so such entries still pass the > -1
                ' test.
                If (Val(colPacote.Item(i)) > -1) AndAlso IsNothing(lsvRamal.Items.Item("i" & colPacote(i))) Then


                    ' A free line gets the green icon2 and any other state gets the red icon1.
                    ' AtualizaListaAgente follows the same colour rule.
                    If colPacote(i + 2) = enumEstado.ictiLIN_LIVR Then
                        itmAux = lsvRamal.Items.Add("i" & colPacote(i), "", "icon2")
                        itmAux.ForeColor = System.Drawing.Color.FromArgb(0, 192, 0)
                    Else
                        itmAux = lsvRamal.Items.Add("i" & colPacote(i), "", "icon1")
                        itmAux.ForeColor = Color.Red

                    End If
                    itmAux.Text = colPacote(i + 1)
                    itmAux.SubItems.Add(colPacote(i))
                    itmAux.SubItems.Add(gfDescricaoEstadoRamal(colPacote(i + 2)))
                    itmAux.Tag = "@"

                End If
                ' An existing row is redrawn only when the description text changes. Codes 1 and 4
                ' both read "Ocupado", so a switch between them leaves the icon and the name as
                ' they are.
                If (Val(colPacote.Item(i)) > -1) Then
                    If gfDescricaoEstadoRamal(colPacote(i + 2)) <> lsvRamal.Items.Item("i" & colPacote(i)).SubItems(2).Text Then

                        If colPacote(i + 2) = enumEstado.ictiLIN_LIVR Then
                            lsvRamal.Items.Item("i" & colPacote(i)).ImageKey = "icon2"
                            lsvRamal.Items.Item("i" & colPacote(i)).ForeColor = System.Drawing.Color.FromArgb(0, 192, 0)

                        Else
                            lsvRamal.Items.Item("i" & colPacote(i)).ImageKey = "icon1"
                            lsvRamal.Items.Item("i" & colPacote(i)).ForeColor = Color.Red

                        End If

                        lsvRamal.Items.Item("i" & colPacote(i)).Text = colPacote(i + 1)
                        lsvRamal.Items.Item("i" & colPacote(i)).SubItems.Item(1).Text = colPacote(i)
                        lsvRamal.Items.Item("i" & colPacote(i)).SubItems.Item(2).Text = gfDescricaoEstadoRamal(colPacote(i + 2))
                    End If
                    lsvRamal.Items.Item("i" & colPacote(i)).Tag = "@"

                End If
            Next
        End If
        ' Sweep: rows not marked in this pass are removed, and marked rows have the tag cleared
        ' ready for the next refresh.
        For Each itmAux In lsvRamal.Items
            If itmAux.Tag <> "@" Then
                itmAux.Remove()
            Else
                itmAux.Tag = ""
            End If
        Next itmAux
    End Sub
    ''' <summary>
    ''' Same mark-and-sweep for lsvAgente, but the entries from index 4 come in groups of four:
    ''' name, extension, line state, pause code. Rows are keyed by the extension at i+1.
    ''' </summary>
    Sub AtualizaListaAgente(ByVal colPacote As Collection)
        Dim i As Integer
        Dim itmAux As ListViewItem
        If Not TypeName(colPacote) = "Nothing" Then
            For i = 4 To colPacote.Count() - 2 Step 4
                If (Val(colPacote.Item(i + 1)) > -1) Then
                    If IsNothing(lsvAgente.Items.Item("i" & colPacote(i + 1))) Then
                        ' Green only when the line is free and the pause code is 1, which
                        ' gfDescricaoEstadoPausa shows as "Pausa Desativada".
                        If colPacote(i + 2) = enumEstado.ictiLIN_LIVR And colPacote(i + 3) = 1 Then
                            itmAux = lsvAgente.Items.Add("i" & colPacote(i + 1), "", "icon2")
                            itmAux.ForeColor = System.Drawing.Color.FromArgb(0, 192, 0)
                        Else
                            itmAux = lsvAgente.Items.Add("i" & colPacote(i + 1), "", "icon1")
                            itmAux.ForeColor = Color.Red
                        End If
                        ' Capitalises only the first letter, so "SUPORTE" becomes "Suporte".
                        itmAux.Text = UCase(Mid(colPacote(i), 1, 1)) & LCase(Mid(colPacote(i), 2))
                        itmAux.SubItems.Add(colPacote(i + 1))
                        itmAux.SubItems.Add(gfDescricaoEstadoRamal(colPacote(i + 2)))
                        itmAux.SubItems.Add(gfDescricaoEstadoPausa(colPacote(i + 3)))

                        itmAux.Tag = "@"
                    End If
                    ' A row is refreshed when either the state text or the pause text differs from
                    ' the new packet.
                    If gfDescricaoEstadoRamal(colPacote(i + 2)) <> lsvAgente.Items.Item("i" & colPacote(i + 1)).SubItems.Item(2).Text Or
                        gfDescricaoEstadoPausa(colPacote(i + 3)) <> lsvAgente.Items.Item("i" & colPacote(i + 1)).SubItems.Item(3).Text Then

                        If colPacote(i + 2) = enumEstado.ictiLIN_LIVR And colPacote(i + 3) = 1 Then
                            lsvAgente.Items.Item("i" & colPacote(i + 1)).ImageKey = "icon2"
                            lsvAgente.Items.Item("i" & colPacote(i + 1)).ForeColor = System.Drawing.Color.FromArgb(0, 192, 0)
                        Else
                            lsvAgente.Items.Item("i" & colPacote(i + 1)).ImageKey = "icon1"
                            lsvAgente.Items.Item("i" & colPacote(i + 1)).ForeColor = Color.Red

                        End If

                        lsvAgente.Items.Item("i" & colPacote(i + 1)).Text = UCase(Mid(colPacote(i), 1, 1)) & LCase(Mid(colPacote(i), 2))
                        lsvAgente.Items.Item("i" & colPacote(i + 1)).SubItems.Item(1).Text = colPacote(i + 1)
                        lsvAgente.Items.Item("i" & colPacote(i + 1)).SubItems.Item(2).Text = gfDescricaoEstadoRamal(colPacote(i + 2))
                        lsvAgente.Items.Item("i" & colPacote(i + 1)).SubItems.Item(3).Text = gfDescricaoEstadoPausa(colPacote(i + 3))
                    End If
                    lsvAgente.Items.Item("i" & colPacote(i + 1)).Tag = "@"
                End If
            Next
        End If
        For Each itmAux In lsvAgente.Items
            If itmAux.Tag <> "@" Then
                itmAux.Remove()
            Else
                itmAux.Tag = ""
            End If
        Next itmAux
    End Sub

    ''' <summary>
    ''' Copies the extension column (subitem 1) into txtDestino and runs the OK logic at once.
    ''' </summary>
    Private Sub lsvAgente_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvAgente.DoubleClick
        If lsvAgente.SelectedItems.Count > 0 Then
            txtDestino.Text = lsvAgente.SelectedItems.Item(0).SubItems.Item(1).Text
            Call cmdOK_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause. It copies the Text of SelectedItems index 1, the second selected
    ''' item.
    ''' </summary>
    Private Sub lsvAgente_ItemClick()
        txtDestino.Text = lsvAgente.SelectedItems.Item(1).Text
    End Sub

    ''' <summary>
    ''' Same toggle as lsvAgente_ColumnClick, but it addresses lsvRamal directly instead of sender.
    ''' </summary>
    Private Sub lsvRamal_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lsvRamal.ColumnClick

        If lsvRamal.Sorting = Windows.Forms.SortOrder.Descending Then
            lsvRamal.Sorting = Windows.Forms.SortOrder.Ascending
        Else
            lsvRamal.Sorting = Windows.Forms.SortOrder.Descending
        End If

    End Sub

    Private Sub lsvRamal_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lsvRamal.DoubleClick
        If lsvRamal.SelectedItems.Count > 0 Then
            txtDestino.Text = lsvRamal.SelectedItems.Item(0).SubItems.Item(1).Text
            Call cmdOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub lsvRamal_ItemClick()
        txtDestino.Text = lsvRamal.SelectedItems.Item(1).Text
    End Sub
    Private Sub txtDestino_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDestino.KeyDown
        ' KeyCode 13 is Enter, which submits the typed number.
        If e.KeyCode = 13 Then
            Call cmdOK_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub txtDestino_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDestino.KeyPress
        ' And binds tighter than Or, so a key is dropped when it is neither a digit nor backspace,
        ' or when it is Enter or Escape. For example, '5' passes, 'a' is blocked and backspace
        ' passes.
        If Not IsNumeric(e.KeyChar) And e.KeyChar <> vbBack Or e.KeyChar = ChrW(Keys.Enter) Or e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Each tick sends both list requests again, so the views follow extension and agent changes
    ''' while the form is open.
    ''' </summary>
    Private Sub tmrAtualizaTela_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrAtualizaTela.Tick
        Call EnviaPacoteListaAgentes()
        Call EnviaPacoteListaRamais()
    End Sub

    ''' <summary>
    ''' Codes 0, 2 and 3 have their own text, and every other value, including 1 and negative ones,
    ''' reads "Ocupado". cmdOK_Click compares against the exact "Livre" text.
    ''' </summary>
    Public Function gfDescricaoEstadoRamal(ByVal intEstado As Integer) As String
        Select Case intEstado
            Case 0
                gfDescricaoEstadoRamal = "Livre"
            Case 2
                gfDescricaoEstadoRamal = "Inoperante"
            Case 3
                gfDescricaoEstadoRamal = "Inapto"
            Case Else
                gfDescricaoEstadoRamal = "Ocupado"
        End Select


    End Function

    ''' <summary>
    ''' Only codes 1 to 3 set a result. Any other value returns Nothing, which compares equal to an
    ''' empty subitem text. cmdOK_Click depends on "Desa" appearing in the code 1 text.
    ''' </summary>
    Public Function gfDescricaoEstadoPausa(ByVal intEstado As Integer) As String
        On Error GoTo Fim

        Select Case intEstado
            Case 1
                gfDescricaoEstadoPausa = "Pausa Desativada"
            Case 2
                gfDescricaoEstadoPausa = "Pausa Eventual"
            Case 3
                gfDescricaoEstadoPausa = "Pausa Produtiva"
        End Select
Fim:

    End Function

    ''' <summary>
    ''' Frames the request as Chr(&amp;H3), "12;", a fresh NSU value, ";" and Chr(&amp;H7), then
    ''' passes it to EnviaPacote.
    ''' </summary>
    Private Sub EnviaPacoteListaAgentes()
        retboolean = False
        Dim pNSU As Long
        Dim pcote As String

        pNSU = NSU()
        pcote = Chr(&H3) & "12;" & (pNSU) & ";" & Chr(&H7)
        EnviaPacote(pcote)


    End Sub

    ''' <summary>
    ''' Same frame as EnviaPacoteListaAgentes, but with 11 in the first field.
    ''' </summary>
    Private Sub EnviaPacoteListaRamais()
        Dim pNSU As Long
        Dim pcote As String

        pNSU = NSU()

        pcote = Chr(&H3) & "11;" & (pNSU) & ";" & Chr(&H7)
        EnviaPacote(pcote)


    End Sub


End Class
