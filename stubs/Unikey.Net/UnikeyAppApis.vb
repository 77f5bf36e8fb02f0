' STAND-IN: the UniKey USB licence dongle's library (Unikey.Net.Apis.UnikeyAppApis).
' No dongle can be attached here, so every call answers as the library does when no key is
' plugged in: nothing is found, no logon succeeds, no soft ID is read. It never grants a licence.
Namespace Unikey.Net.Apis
    Public Class UnikeyAppApis
        ' Non-zero: the dongle library's "no key found" answer (0 is success).
        Private Const ERROR_UNIKEY_NOT_FOUND As Long = 200

        Public Shared Function UniKey_Find(ByVal keyHandles() As Long, ByVal hids() As Long, ByRef count As Long) As Long
            count = 0
            Return ERROR_UNIKEY_NOT_FOUND
        End Function

        Public Shared Function UniKey_User_Logon(ByVal handle As Long, ByVal password1 As UShort, ByVal password2 As UShort) As Long
            Return ERROR_UNIKEY_NOT_FOUND
        End Function

        Public Shared Function UniKey_Read_SoftID(ByVal handle As Long, ByRef softId As Long) As Long
            softId = 0
            Return ERROR_UNIKEY_NOT_FOUND
        End Function
    End Class
End Namespace
