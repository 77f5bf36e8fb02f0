''' <summary>
''' Holds the display texts for agent states and other chat labels as shared module variables,
''' starting with Portuguese values. IdomaChat overwrites all of them for "pt-BR", "en-US" or
''' "es-ES", chosen from varCliente.Idoma. frmChat calls it on load, and gfDescricaoEstadoRamal
''' reads these variables, so labels follow the most recent call.
''' </summary>
Module modChat

    ''' <summary>
    ''' These initial values apply until IdomaChat runs; they match the pt-BR branch.
    ''' </summary>
    Public CHAT_LIVRE As String = "Online"
    Public CHAT_OCUPADO As String = "Telefone"
    Public CHAT_INOPERANTE As String = "Inoperante"
    Public CHAT_INAPTO As String = "Inválido"
    Public CHAT_ESTRATEGIAS As String = "Estratégias"
    Public CHAT_CARENCIA As String = "Carência"
    Public CHAT_FORACARENCIA As String = "Fora da Carência"
    Public CHAT_GESTAO As String = "Gestão"
    Public CHAT_VIDEO As String = "Vídeo"
    Public CHAT_PRETRATAMENTO As String = "Pré-tratamento"
    Public CHAT_POSTRATAMENTO As String = "Pós-tratamento"

    ''' <summary>
    ''' With any language code other than the three handled, nothing is assigned. Whatever values
    ''' were set last, the defaults or an earlier call's, stay in place.
    ''' </summary>
    Public Sub IdomaChat()

        'Carregar idioma
        If varCliente.Idoma = "pt-BR" Then
            'PORTUGUÊS
            CHAT_LIVRE = "Online"
            CHAT_OCUPADO = "Telefone"
            CHAT_INOPERANTE = "Inoperante"
            CHAT_INAPTO = "Inválido"
            CHAT_ESTRATEGIAS = "Estratégias"
            CHAT_CARENCIA = "Carência"
            CHAT_FORACARENCIA = "Fora da Carência"
            CHAT_GESTAO = "Gestão"
            CHAT_VIDEO = "Vídeo"
            CHAT_PRETRATAMENTO = "Pré-tratamento"
            CHAT_POSTRATAMENTO = "Pós-tratamento"

        ElseIf varCliente.Idoma = "en-US" Then
            'ENGLISH
            CHAT_LIVRE = "Online"
            ' Only the first four variables are read in the shown code, through
            ' gfDescricaoEstadoRamal; the rest are set here for other users of the module.
            CHAT_OCUPADO = "Phone"
            CHAT_INOPERANTE = "Offline"
            CHAT_INAPTO = "Invalid"
            CHAT_ESTRATEGIAS = "Strategies"
            CHAT_CARENCIA = "Grace"
            CHAT_FORACARENCIA = "Out of grace"
            CHAT_GESTAO = "Management"
            CHAT_VIDEO = "Video"
            CHAT_PRETRATAMENTO = "Pre-treatment"
            CHAT_POSTRATAMENTO = "Post-treatment"

        ElseIf varCliente.Idoma = "es-ES" Then
            'ESPAÑOL
            CHAT_LIVRE = "En línea"
            CHAT_OCUPADO = "Telefònico"
            CHAT_INOPERANTE = "Off line"
            CHAT_INAPTO = "Inválido"
            CHAT_ESTRATEGIAS = "Estrategias"
            CHAT_CARENCIA = "Carencia"
            CHAT_FORACARENCIA = "Fuera carencia"
            CHAT_GESTAO = "Gestiòn"
            CHAT_VIDEO = "Video"
            CHAT_PRETRATAMENTO = "Pre-tratamiento"
            CHAT_POSTRATAMENTO = "Post-tratamiento"

        End If

    End Sub

End Module
