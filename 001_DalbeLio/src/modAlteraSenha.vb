''' <summary>
''' Holds the password-change screen's captions, tooltips and messages as public module fields, and
''' fills them in one language chosen from the machine's region. Idoma_senha must run before the
''' fields are read, because they start as Nothing, and each call overwrites the fields it assigns.
''' Region "BR" gives Portuguese, a fixed list of region codes gives Spanish, and every other code
''' gives English. The same call also sets LOGIN_TIP_txt_Text_btn_parametros in the chosen language.
''' </summary>
Module modAlteraSenha

    ''' <summary>
    ''' Each of these stays Nothing until Idoma_senha assigns it, so code that reads them before
    ''' that call gets Nothing rather than text.
    ''' </summary>
    Public Logsistema_TITULO As String 'Alteração senha 
    Public Logsistema_rot_loginsistema As String 'Alteração senha 
    ''' <summary>
    ''' Despite the name, Idoma_senha stores the current-password label here, for example "Senha
    ''' Atual" for BR.
    ''' </summary>
    Public Logsistema_rot_Usuário As String 'Alteração senha 
    Public Logsistema_rot_senha As String 'Alteração senha 
    Public Logsistema_rot_Confsenha As String 'Alteração senha 
    Public Logsistema_rot_Grav As String 'Alteração senha 
    Public Logsistema_rot_Cancelar As String 'Alteração senha 
    ''' <summary>
    ''' Likewise holds the tooltip for the current-password box, not a user name.
    ''' </summary>
    Public Logsistema_TIP_txt_Usuario As String 'Alteração senha 
    Public Logsistema_TIP_txt_Text_Senha As String 'Alteração senha 
    Public Logsistema_TIP_txt_Confsenha As String 'Alteração senha 
    Public Logsistema_TIP_Grav As String 'Alteração senha 
    Public Logsistema_TIP_Cancelar As String 'Alteração senha 
    Public Logsistema_MSG_SenhaInvalida As String 'Alteração senha 
    Public Logsistema_MSG_senha As String 'Alteração senha 
    Public Logsistema_MSG_Localizado As String 'Alteração senha 
    Public Logsistema_MSG_Confsenha As String 'Alteração senha 
    Public Logsistema_MSG_Senhabranco As String 'Alteração senha 
    Public Logsistema_MSG_ErroCom As String 'Alteração senha 
    Public Logsistema_MSG_SUCESSO As String 'Alteração senha 
    Public Logsistema_MSG_ERRO_ALTERACAO As String 'Alteração senha 


    ''' <summary>
    ''' Reads RegionInfo.CurrentRegion, which follows the user's culture settings, and uses its
    ''' Name, the two-letter region code, to pick one branch.
    ''' </summary>
    Sub Idoma_senha()
        Select Case System.Globalization.RegionInfo.CurrentRegion.Name
            ' A pt-BR culture gives "BR" and Portuguese; pt-PT gives "PT", which no Case lists, so
            ' it falls through to English.
            Case "BR"
                Logsistema_TITULO = "Alterar Senha | Client"
                Logsistema_rot_loginsistema = "Alterar Senha"
                Logsistema_rot_Usuário = "Senha Atual"
                Logsistema_rot_senha = "Nova Senha"
                Logsistema_rot_Confsenha = "Confirmação "
                Logsistema_rot_Grav = "Salvar (F2)"
                Logsistema_rot_Cancelar = "Cancelar (F12)"
                Logsistema_TIP_txt_Usuario = "Informe Senha Atual"
                Logsistema_TIP_txt_Text_Senha = "Informe a Nova Senha "
                Logsistema_TIP_txt_Confsenha = "Confirme a Nova Senha "
                ' Sets a tooltip for a parameters button that is not one of this module's own
                ' fields, so calling Idoma_senha also changes that text.
                LOGIN_TIP_txt_Text_btn_parametros = "Clique Para Acessar as Configurações de Parametros  "
                Logsistema_TIP_Grav = "Clique para Gravar as Informações "
                Logsistema_TIP_Cancelar = "Clique Para Cancelar "
                Logsistema_MSG_SenhaInvalida = "Nova senha é inválida! Verifique."
                Logsistema_MSG_senha = "Senha atual não confere! Verifique."
                Logsistema_MSG_Localizado = "Sevidor LanmeZo não localizado, verifique conexões de rede e configuração do sistema!"
                Logsistema_MSG_Confsenha = "Senha de confirmação não é igual a nova senha! Verifique."
                Logsistema_MSG_ErroCom = "Servidor LanmeZo não responde, verifique conexões de rede e configuração do sistema!"
                Logsistema_MSG_SUCESSO = "SENHA ATUALIZADA COM SUCESSO!"
                Logsistema_MSG_ERRO_ALTERACAO = "ERRO NO PROCESSO DE ATUALIZAÇÃO!"

            ' Codes are matched exactly and in upper case, as RegionInfo.Name returns them; es-MX
            ' gives "MX" and lands here, while es-US gives "US" and falls to English.
            Case "CL", "AR", "CO", "BO", "CR", "ES", "NI", "PA", "PE", "RE", "UR", "VE", "PY", "UY", "MX", "HN", "SV", "GT", "DO", "EC"
                Logsistema_TITULO = "Cambiar Seña"
                Logsistema_rot_loginsistema = "Cambio de Seña "
                Logsistema_rot_Usuário = "Seña actual"
                Logsistema_rot_senha = " Nueva Seña"
                Logsistema_rot_Confsenha = "Confirmación"
                Logsistema_rot_Grav = " Registro (F2)"
                Logsistema_rot_Cancelar = " Cancelar (F12)"
                Logsistema_TIP_txt_Usuario = "Informe la seña actual"
                Logsistema_TIP_txt_Text_Senha = "Informe la nueva seña "
                Logsistema_TIP_txt_Confsenha = "Confirmar nueva seña "
                LOGIN_TIP_txt_Text_btn_parametros = "Haz clic aquí para acceder a la configuración de los parámetros  "
                Logsistema_TIP_Grav = "Haga clic para guardar la información "
                Logsistema_TIP_Cancelar = "Haz clic aquí para cancelar "
                Logsistema_MSG_SenhaInvalida = "Nueva seña no es válida! Verificación."
                Logsistema_MSG_senha = "La seña actual no son iguales! Verificación."
                Logsistema_MSG_Localizado = "LanmeZo Servidor no encontrado, compruebe la conexión de red y configuración del sistema!"
                Logsistema_MSG_Confsenha = "Confirmación de seña no coincide con la nueva seña! Verificación."
                Logsistema_MSG_ErroCom = "LanmeZo Servidor no responde, compruebe la conexión de red y configuración del sistema!"
                Logsistema_MSG_SUCESSO = ""
                Logsistema_MSG_ERRO_ALTERACAO = ""

            ' Any region code not listed above ends up here, so English is the default.
            Case Else
                Logsistema_TITULO = "Change Password"
                Logsistema_rot_loginsistema = "Password Change "
                Logsistema_rot_Usuário = "Current Password"
                Logsistema_rot_senha = "New Password "
                Logsistema_rot_Confsenha = "Confirmação "
                Logsistema_rot_Grav = "Record (F2)"
                Logsistema_rot_Cancelar = "Cancel (F12)"
                Logsistema_TIP_txt_Usuario = "Enter Current Password"
                Logsistema_TIP_txt_Text_Senha = "Enter New Password "
                Logsistema_TIP_txt_Confsenha = "Confirm New Password "
                LOGIN_TIP_txt_Text_btn_parametros = "Click to access the settings of Parameters  "
                Logsistema_TIP_Grav = "Click to Save Information "
                Logsistema_TIP_Cancelar = "Click to Cancel "
                Logsistema_MSG_SenhaInvalida = "New password is invalid! Check."
                Logsistema_MSG_senha = "Current password do not match! Check."
                Logsistema_MSG_Localizado = "LanmeZo Server not found, check your network connection and system configuration!"
                Logsistema_MSG_Confsenha = "Confirmation password does not match the new password! Check."
                Logsistema_MSG_ErroCom = "LanmeZo Server does not respond, check your network connection and system configuration!"
                Logsistema_MSG_SUCESSO = ""
                Logsistema_MSG_ERRO_ALTERACAO = ""

        End Select
    End Sub

End Module
