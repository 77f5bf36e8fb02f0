''' <summary>
''' Chat window for exchanging messages with other agents. On load and on each timer tick it sends a
''' list-request packet. The public AtualizaListaAgente merges a flat collection of agent records
''' into the list view, and ReceberMensagem appends incoming text to the transcript. Outgoing text,
''' and the supervisor's pause answers, go as separate chat packets to every checked agent. On
''' closing, the transcript is passed to clsMixer.Grava_Chat.
''' </summary>
Public Class frmChat

    Dim retboolean As Boolean = False
    Public retcolAgente As New Collection

    ''' <summary>
    ''' Each tick repeats the request, so the agent list refreshes only as often as the timer fires.
    ''' </summary>
    Private Sub tmrAtualizaTela_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAtualizaTela.Tick
        EnviaPacoteListaAgentes()
    End Sub

    Private Sub EnviaPacoteListaAgentes()

        Dim strPacote As String
        Dim strNSU As String

        retboolean = False
        strNSU = NSU()
        ' The packet is framed by Chr(3) and Chr(7), with fields separated by ";": type 12, then
        ' the sequence value from NSU.
        strPacote = Chr(3) & "12;" & strNSU & ";" & Chr(7)
        EnviaPacote(strPacote)

    End Sub


    ''' <summary>
    ''' Records are read in groups starting at index 4, with nickname at intPos, a numeric value at
    ''' intPos+1 and a state code at intPos+2. New nicknames are added and existing ones updated.
    ''' Every item not seen in this call is then removed, so an empty collection clears the list.
    ''' </summary>
    Public Sub AtualizaListaAgente(ByVal colRamais As Collection)

        Dim intPos As Integer
        Dim lstItem As ListViewItem

        If colRamais.Count > 0 Then

            'NO PACOTE VEM APELIDO + ' ' + ESTADO. NÃO MUDA O QUE CHEGOU...
            For intPos = 4 To colRamais.Count - 2 Step 4

                ' The loop bound Count-2 keeps intPos+2 within the collection: with Count=10,
                ' groups start at 4 and 8. Records whose numeric field is negative are skipped,
                ' and so is the user's own nickname, compared trimmed and case-insensitively.
                If (Val(colRamais(intPos + 1)) > -1 And UCase(colRamais(intPos).ToString.Trim) <> UCase(varCliente.Apelido.Trim)) Then
                    If lsvAgente.Items.ContainsKey(colRamais(intPos).ToString.Trim) = False Then
                        lstItem = lsvAgente.Items.Add(colRamais(intPos), colRamais(intPos), "")
                        lstItem.Text = UCase(Mid(colRamais(intPos), 1, 1)) & LCase(Mid(colRamais(intPos), 2))
                        lstItem.SubItems.Add(gfDescricaoEstadoRamal(colRamais(intPos + 2)))
                    Else
                        lstItem = lsvAgente.Items.Item(colRamais(intPos).ToString.Trim)
                        lstItem.SubItems(1).Text = gfDescricaoEstadoRamal(colRamais(intPos + 2))
                    End If
                    ' Only the free state is shown green; every other code is red.
                    If colRamais(intPos + 2) = enumEstado.ictiLIN_LIVR Then
                        lstItem.ForeColor = Color.FromArgb(0, 192, 0)
                    Else
                        lstItem.ForeColor = Color.Red
                    End If
                    ' Marks the item as present in this update so the sweep below keeps it.
                    lstItem.Tag = "@"
                End If

            Next

        End If

        ' Marked items are kept with their mark cleared for the next call; unmarked ones are
        ' removed.
        For Each lstItem In lsvAgente.Items
            If lstItem.Tag = "@" Then
                lstItem.Tag = ""
            Else
                lstItem.Remove()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only 0, 2 and 3 have their own label; 1 and any other code fall to CHAT_OCUPADO. The texts
    ''' are the modChat variables, so they follow the last IdomaChat call.
    ''' </summary>
    Public Function gfDescricaoEstadoRamal(ByVal intEstado As Integer) As String
        Select Case intEstado
            Case 0
                Return CHAT_LIVRE
            Case 2
                Return CHAT_INOPERANTE
            Case 3
                Return CHAT_INAPTO
            Case Else
                Return CHAT_OCUPADO
        End Select
    End Function

    Private Sub frmChat_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim clsMixer As New clsMixer()

        ' The form is disposed only when saving succeeds; the close itself is not cancelled.
        If clsMixer.Grava_Chat(Me.txtReceber.Text) Then
            Me.Dispose()
        Else
        End If

    End Sub

    Private Sub frmChat_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Language strings are loaded before the first list request so state labels use the
        ' selected language.
        IdomaChat()
        EnviaPacoteListaAgentes()
    End Sub

    Public Sub ReceberMensagem(ByVal strAgente As String, ByVal strMensagem As String)
        ' The empty check avoids a leading blank line; entries are "NAME:" then the message on the
        ' next line.
        If txtReceber.Text = "" Then
            txtReceber.Text = UCase(strAgente) & ":" & Chr(13) & Chr(10) & strMensagem
        Else
            txtReceber.Text = txtReceber.Text & Chr(13) & Chr(10) & UCase(strAgente) & ":" & Chr(13) & Chr(10) & strMensagem
        End If
        txtReceber.SelectionStart = txtReceber.TextLength
        'para trazer a janela automaticamente para frente
        Me.TopMost = True
        Me.TopMost = False

        txtReceber.SelectionStart = txtReceber.TextLength
        txtReceber.ScrollToCaret()

        txtEnviar.Focus()
    End Sub

    Private Sub txtEnviar_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEnviar.KeyPress

        Dim lstItem As ListViewItem

        If e.KeyChar = Chr(13) Then 'Código da tecla Enter

            ' Marking the key handled keeps Enter from reaching the text box.
            e.Handled = True
            If txtEnviar.Text = "" Then
                Exit Sub
            End If

            For Each lstItem In lsvAgente.Items

                If lstItem.Checked Then
                    ' The item's display text, with the first letter capitalized, is what goes out
                    ' as the recipient.
                    EnviaPacoteChat(lstItem.Text, txtEnviar.Text)
                End If

            Next

            ' The local echo is written even when no agent is checked.
            If txtReceber.Text = "" Then
                txtReceber.Text = UCase(varCliente.Apelido) & ":" & Chr(13) & Chr(10) & txtEnviar.Text
            Else
                txtReceber.Text = txtReceber.Text & Chr(13) & Chr(10) & UCase(varCliente.Apelido) & ":" & Chr(13) & Chr(10) & txtEnviar.Text
            End If

            txtReceber.SelectionStart = txtReceber.TextLength
            txtReceber.ScrollToCaret()
            txtEnviar.Text = ""

        End If

    End Sub

    Private Sub EnviaPacoteChat(ByVal strAgente As String, ByVal strMensagem As String)

        Dim strPacote As String
        Dim strNSU As String
        Dim Retorno As Integer

        strNSU = NSU()
        ' Type 8 packet: sequence value, recipient and message between ";" separators, framed like
        ' the list request.
        strPacote = Chr(3) & "8;" & strNSU & ";" & strAgente & ";" & strMensagem & ";" & Chr(7)
        Retorno = EnviaPacote(strPacote)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub CmdSim_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdSim.Click

        ' Errors during sending are ignored, so the transcript line is always written.
        On Error Resume Next
        For Each lstItem As ListViewItem In lsvAgente.Items
            If lstItem.Checked = True Then
                ' A single control character is sent instead of readable text.
                EnviaPacoteChat(lstItem.Text, Chr(6))
            End If
        Next

        If txtReceber.Text = "" Then
            txtReceber.Text = UCase(varCliente.Apelido) & ":" & Chr(13) & Chr(10) & "Pausa liberada pelo Supervisor."
        Else
            txtReceber.Text = txtReceber.Text & Chr(13) & Chr(10) & UCase(varCliente.Apelido) & ":" & Chr(13) & Chr(10) & "Pausa liberada pelo Supervisor."
        End If

        txtReceber.SelectAll()

    End Sub

    Private Sub cmdNao_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNao.Click

        On Error Resume Next
        For Each lstItem As ListViewItem In lsvAgente.Items
            If lstItem.Checked = True Then
                EnviaPacoteChat(lstItem.Text, Chr(21))
            End If
        Next

        If txtReceber.Text = "" Then
            txtReceber.Text = UCase(varCliente.Apelido) & ":" & Chr(13) & Chr(10) & "Pausa negada pelo Supervisor."
        Else
            txtReceber.Text = txtReceber.Text & Chr(13) & Chr(10) & UCase(varCliente.Apelido) & ":" & Chr(13) & Chr(10) & "Pausa negada pelo Supervisor."
        End If

        txtReceber.SelectAll()

    End Sub

End Class
