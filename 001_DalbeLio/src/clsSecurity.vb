' Encrypts and decrypts text with Rijndael using a 256-bit key, 256-bit blocks, CBC mode and zero
' padding, moving ciphertext to and from Base64 text. Both methods take the key and IV as ASCII
' strings, so a value only round-trips when the same pair is given to each. clsParametros uses
' them for the database password kept in its INI file.
Imports System.Security.Cryptography
Imports System.IO

Public Class clsSecurity

    ''' <summary>
    ''' Any exception, such as text that is not valid Base64 or a key of the wrong length, is
    ''' caught, and the function then returns Nothing.
    ''' </summary>
    Function DecryptRJ256(ByVal prm_key As String, ByVal prm_iv As String, ByVal prm_text_to_decrypt As String)
        Try
            Dim sEncryptedString As String = prm_text_to_decrypt
            Dim myRijndael As New RijndaelManaged()
            ' These settings must match EncryptRJ256 exactly; zero padding adds no length marker,
            ' so trailing zero bytes in the original data cannot be told apart from padding.
            myRijndael.Padding = PaddingMode.Zeros
            myRijndael.Mode = CipherMode.CBC
            myRijndael.KeySize = 256
            myRijndael.BlockSize = 256
            Dim key As Byte()
            Dim IV As Byte()
            ' Key and IV must each come to 32 ASCII bytes to match the 256-bit KeySize and
            ' BlockSize, or creating the decryptor throws.
            key = System.Text.Encoding.ASCII.GetBytes(prm_key)
            IV = System.Text.Encoding.ASCII.GetBytes(prm_iv)
            Dim decryptor As ICryptoTransform = myRijndael.CreateDecryptor(key, IV)
            Dim sEncrypted As Byte() = Convert.FromBase64String(sEncryptedString)
            ' The buffer has Length + 1 elements. The trailing Chr(0) characters left by zero padding
            ' and the unused buffer space are trimmed from the returned string.
            Dim fromEncrypt() As Byte = New [Byte](sEncrypted.Length) {}
            Dim msDecrypt As New MemoryStream(sEncrypted)
            Dim csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
            csDecrypt.Read(fromEncrypt, 0, fromEncrypt.Length)
            Return System.Text.Encoding.UTF8.GetString(fromEncrypt).TrimEnd(Chr(0))
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns Base64 text whose decoded length is a multiple of 32 bytes, because zero padding
    ''' fills the last block; e.g. 5 UTF-8 bytes become one 32-byte block.
    ''' </summary>
    Function EncryptRJ256(ByVal prm_key As String, ByVal prm_iv As String, ByVal prm_text_to_encrypt As String)
        Dim sToEncrypt As String
        sToEncrypt = prm_text_to_encrypt
        Dim myRijndael As New RijndaelManaged()
        myRijndael.Padding = PaddingMode.Zeros
        myRijndael.Mode = CipherMode.CBC
        myRijndael.KeySize = 256
        myRijndael.BlockSize = 256
        Dim encrypted() As Byte
        Dim toEncrypt() As Byte
        Dim key() As Byte
        Dim IV() As Byte
        key = System.Text.Encoding.ASCII.GetBytes(prm_key)
        IV = System.Text.Encoding.ASCII.GetBytes(prm_iv)
        Dim encryptor As ICryptoTransform = myRijndael.CreateEncryptor(key, IV)
        Dim msEncrypt As New MemoryStream()
        Dim csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
        ' UTF-8 encoding keeps non-ASCII characters; ASCII text gives the same bytes as before.
        toEncrypt = System.Text.Encoding.UTF8.GetBytes(sToEncrypt)
        csEncrypt.Write(toEncrypt, 0, toEncrypt.Length)
        ' Pads and encrypts the final partial block; without it the last block would be missing
        ' from msEncrypt.
        csEncrypt.FlushFinalBlock()
        encrypted = msEncrypt.ToArray()
        Return (Convert.ToBase64String(encrypted))

    End Function
End Class
