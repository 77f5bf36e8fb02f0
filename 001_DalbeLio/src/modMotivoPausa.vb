''' <summary>
''' Idomapausa sets these fields for Brazil and the listed Latin American regions. Any other
''' region gets the English captions.
''' </summary>
Module modMotivoPausa
    Public PAUSA_TITULO As String
    Public PAUSA_ROT_TITULO As String
    Public PAUSA_ROT_SAIR As String
    Public PAUSA_ROT_PAUSA As String
    Public PAUSA_TIP_cmdSair As String
    Public PAUSA_TIP_cmdDiscar As String
    Public PAUSA_TIP_ListView1 As String
    Public Sub Idomapausa()
        Dim ct1 As String
        ' CurrentRegion follows the culture of the running thread. Its Name is compared below as
        ' an exact string, such as "BR".
        ct1 = Globalization.RegionInfo.CurrentRegion.Name
        If ct1 = "BR" Then
            PAUSA_TITULO = "LanmeZo Cliente - Pausa Produtiva"
            PAUSA_ROT_TITULO = "Selecione o Motivo da Pausa Produtiva!"
            PAUSA_ROT_SAIR = "Cancelar"
            PAUSA_ROT_PAUSA = "Salvar"
            PAUSA_TIP_cmdSair = "Sair"
            PAUSA_TIP_cmdDiscar = "Entrar em Pausa"
            PAUSA_TIP_ListView1 = "Selecione o Motivo da Pausa"
        Else
            ' IdomaParametro repeats this region list. Change both together so the pause dialog
            ' and the settings screen switch language for the same regions.
            If ct1 = "CL" Or _
                ct1 = "AR" Or _
                ct1 = "CO" Or _
                ct1 = "BO" Or _
                ct1 = "CR" Or _
                ct1 = "ES" Or _
                ct1 = "NI" Or _
                ct1 = "PA" Or _
                ct1 = "PE" Or _
                ct1 = "RE" Or _
                ct1 = "UR" Or _
                ct1 = "VE" Or _
                ct1 = "PY" Or _
                ct1 = "UY" Or _
                ct1 = "MX" Or _
                ct1 = "HN" Or _
                ct1 = "SV" Or _
                ct1 = "GT" Or _
                ct1 = "DO" Or _
                ct1 = "EC" Then

                ' These regions get English captions under the same Portuguese title as Brazil.
                PAUSA_TITULO = "LanmeZo Cliente - Pausa Produtiva"
                PAUSA_ROT_TITULO = "Select Productive Pause!"
                PAUSA_ROT_SAIR = "Cancel"
                PAUSA_ROT_PAUSA = "Save"
                PAUSA_TIP_cmdSair = "Exit"
                PAUSA_TIP_cmdDiscar = "Pause Client"
                PAUSA_TIP_ListView1 = "Select Pause"
            Else
                PAUSA_TITULO = "LanmeZo Cliente - Pausa Produtiva"
                PAUSA_ROT_TITULO = "Select Productive Pause!"
                PAUSA_ROT_SAIR = "Cancel"
                PAUSA_ROT_PAUSA = "Save"
                PAUSA_TIP_cmdSair = "Exit"
                PAUSA_TIP_cmdDiscar = "Pause Client"
                PAUSA_TIP_ListView1 = "Select Pause"
            End If
        End If
    End Sub
End Module
