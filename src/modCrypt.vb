Imports System.Security.Cryptography

Module modCrypt
    ''' <summary>
    ''' AES with a 256-bit key, the SHA-256 hash of the passphrase, and an IV from its MD5 hash. The
    ''' result is Base64 text for the config file. Empty text stays empty.
    ''' </summary>
    Public Function AES_Encrypt(ByVal input As String, ByVal pass As String) As String
        If input & "" = "" Then Return ""
        Dim plain() As Byte = System.Text.Encoding.UTF8.GetBytes(input)
        Using aes As Aes = CreateAes(pass)
            Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(plain, 0, plain.Length))
        End Using
    End Function

    ''' <summary>
    ''' Text that is empty, or that was not made by AES_Encrypt with this passphrase, gives "".
    ''' </summary>
    Public Function AES_Decrypt(ByVal input As String, ByVal pass As String) As String
        Try
            If input & "" = "" Then Return ""
            Dim cipher() As Byte = Convert.FromBase64String(input)
            Using aes As Aes = CreateAes(pass)
                Return System.Text.Encoding.UTF8.GetString(aes.CreateDecryptor().TransformFinalBlock(cipher, 0, cipher.Length))
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Function CreateAes(ByVal pass As String) As Aes
        Dim aes As Aes = Aes.Create()
        aes.Key = SHA256.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(pass))
        aes.IV = MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(pass))
        Return aes
    End Function

    ''' <summary>
    ''' A connect string that is already encrypted stays as it is.
    ''' </summary>
    Public Function EncryptODBC(ByVal s As String) As String
        If AES_Decrypt(s, "CONFIG_KEY_PLACEHOLDER") <> "" Then Return s
        Return AES_Encrypt(s, "CONFIG_KEY_PLACEHOLDER")
    End Function

    ''' <summary>
    ''' A plain connect string stays as it is.
    ''' </summary>
    Public Function DecryptODBC(ByVal s As String) As String
        Dim plain As String = AES_Decrypt(s, "CONFIG_KEY_PLACEHOLDER")
        If plain = "" Then Return s & ""
        Return plain
    End Function
End Module
