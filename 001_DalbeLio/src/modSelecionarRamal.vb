''' <summary>
''' Texts of frmSelecionarRamal. Idiomaramal sets them for Brazil and the listed Latin American
''' regions, as Idomapausa does; SELECIONA_Msg_MsgBox is set by IdiomaAgente.
''' </summary>
Module modSelecionarRamal
    ''' <summary>
    ''' Module-level texts shared by every reader; each stays Nothing until a routine assigns it, so
    ''' a form that reads them before Idiomaramal runs gets no text.
    ''' </summary>
    Public SELECIONA_ROT_lblMensagem As String
    Public SELECIONA_ROT_desc As String
    Public SELECIONA_ROT_ColumnHeader1 As String
    Public SELECIONA_ROT_ColumnHeader2 As String
    Public SELECIONA_ROT_ColumnHeader3 As String
    Public SELECIONA_ROT_Desc1 As String
    Public SELECIONA_ROT_LblSair As String
    Public SELECIONA_ROT_LblDiscar As String
    Public SELECIONA_Msg_Ramal_Ocupado As String
    ''' <summary>
    ''' No branch of Idiomaramal assigns this field, so calling Idiomaramal never overwrites it.
    ''' </summary>
    Public SELECIONA_Msg_MsgBox As String

    ''' <summary>
    ''' Reads the region again on every call and each branch assigns the same nine fields, so a
    ''' second call after a region change replaces every text it owns.
    ''' </summary>
    Public Sub Idiomaramal()
        ' RegionInfo.CurrentRegion.Name is the two-letter region code, so a pt-BR machine gives
        ' "BR" and takes the first branch.
        Select Case Globalization.RegionInfo.CurrentRegion.Name
            Case "BR"
                SELECIONA_ROT_lblMensagem = "Selecione o Agente ou o Ramal"
                SELECIONA_ROT_desc = "Agente"
                SELECIONA_ROT_ColumnHeader1 = "Ramal"
                SELECIONA_ROT_ColumnHeader2 = "Estado"
                SELECIONA_ROT_ColumnHeader3 = "Pausa"
                SELECIONA_ROT_Desc1 = "Descrição"
                SELECIONA_ROT_LblSair = "Sair"
                SELECIONA_ROT_LblDiscar = "Discar"
                SELECIONA_Msg_Ramal_Ocupado = "Agente não está livre!"
            ' Any region name in this list gets the Spanish texts; the match is on the exact code
            ' string.
            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"
                SELECIONA_ROT_lblMensagem = "Seleccione el Agente o la Extensión"
                SELECIONA_ROT_desc = "Agente"
                SELECIONA_ROT_ColumnHeader1 = "Extensión"
                SELECIONA_ROT_ColumnHeader2 = "Estado"
                SELECIONA_ROT_ColumnHeader3 = "Pausa"
                SELECIONA_ROT_Desc1 = "Descripción"
                SELECIONA_ROT_LblSair = "Salir"
                SELECIONA_ROT_LblDiscar = "Marcar"
                SELECIONA_Msg_Ramal_Ocupado = "¡El agente no está libre!"
            ' Every region named in neither list above, for example "US", falls through to the
            ' English texts.
            Case Else
                SELECIONA_ROT_lblMensagem = "Select the Agent or the Extension"
                SELECIONA_ROT_desc = "Agent"
                SELECIONA_ROT_ColumnHeader1 = "Extension"
                SELECIONA_ROT_ColumnHeader2 = "State"
                SELECIONA_ROT_ColumnHeader3 = "Pause"
                SELECIONA_ROT_Desc1 = "Description"
                SELECIONA_ROT_LblSair = "Exit"
                SELECIONA_ROT_LblDiscar = "Dial"
                SELECIONA_Msg_Ramal_Ocupado = "The agent is not free!"
        End Select
    End Sub
End Module
