''' <summary>
''' Idomapausa sets these fields in Portuguese for Brazil and in English for any other region.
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
            ' Every other region, the Latin American ones included, gets English captions under
            ' the same Portuguese title as Brazil.
            PAUSA_TITULO = "LanmeZo Cliente - Pausa Produtiva"
            PAUSA_ROT_TITULO = "Select Productive Pause!"
            PAUSA_ROT_SAIR = "Cancel"
            PAUSA_ROT_PAUSA = "Save"
            PAUSA_TIP_cmdSair = "Exit"
            PAUSA_TIP_cmdDiscar = "Pause Client"
            PAUSA_TIP_ListView1 = "Select Pause"
        End If
    End Sub
End Module
