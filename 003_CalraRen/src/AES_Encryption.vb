Public Class AES_Encryption
    Private ReadOnly keyCbc, keyEcb As String

    Public Sub New(ByVal strKeyCbc As String, ByVal strKeyEcb As String)
        keyCbc = strKeyCbc
        keyEcb = strKeyEcb
    End Sub

    '/// <summary>
    '/// Encrypt Data Using AES CBC Mode
    '/// </summary>
    '/// <param name="Plaintext">String to encrypt</param>
    '/// <returns>Encrypted String</returns>

    Public Function Encrypt_CBC(ByVal plaintext As String) As String
        Dim rijndaelManaged As New System.Security.Cryptography.RijndaelManaged()
        Dim sha256CryptoServiceProvider As New System.Security.Cryptography.SHA256Cng()

        Try
            Dim encrypt = String.Empty
            Dim cipher = String.Empty
            rijndaelManaged.GenerateIV()
            rijndaelManaged.Key = sha256CryptoServiceProvider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(keyCbc))
            rijndaelManaged.Mode = System.Security.Cryptography.CipherMode.CBC
            Dim rijndaelManagedEncrypt = rijndaelManaged.CreateEncryptor()
            ' criptografar
            Dim Buffer = System.Text.Encoding.UTF8.GetBytes(plaintext)

            cipher = Convert.ToBase64String(rijndaelManagedEncrypt.TransformFinalBlock(Buffer, 0, Buffer.Length))
            ' isso joga o vetor de inicializacao aleatorio na string de encrypt
            encrypt = Convert.ToBase64String(rijndaelManaged.IV) + cipher
            Return encrypt
        Catch ez As Exception
            Return ""
        Finally
            rijndaelManaged.Clear()
            sha256CryptoServiceProvider.Clear()
        End Try
    End Function

    '/// <summary>
    '/// Decrypt Data Using AES CBC Mode
    '/// </summary>
    '/// <param name="ciphertext">String to decrypt</param>
    '/// <returns>Decrypted String</returns>

    Public Function Decrypt_CBC(ByVal ciphertext As String) As String
        If String.IsNullOrEmpty(ciphertext) Then
            Return String.Empty
        Else
            Dim rijndaelManaged As New System.Security.Cryptography.RijndaelManaged()
            Dim sha256CryptoServiceProvider As New System.Security.Cryptography.SHA256Cng()
            Dim decrypt = String.Empty
            Dim cipher = String.Empty
            Try
                Dim separator = "=="
                Dim strIv = ciphertext.Split(New String() {separator}, StringSplitOptions.None)
                Dim iv = strIv(0) + "=="
                If strIv.Length = 3 Then
                    cipher = strIv(1) + "=="
                Else
                    cipher = strIv(1)
                End If
                ' Remove the Initialization Vector from the
                ' encrypted source and use it below.
                rijndaelManaged.Key =
                sha256CryptoServiceProvider.ComputeHash(System.Text.Encoding.UTF8.GetBytes(keyCbc))
                rijndaelManaged.IV = Convert.FromBase64String(iv)
                rijndaelManaged.Mode = System.Security.Cryptography.CipherMode.CBC
                Dim rijndaelManagedDecrypt = rijndaelManaged.CreateDecryptor()
                ' descriptografar
                Dim buffer As Byte() = Convert.FromBase64String(cipher)
                decrypt =
                System.Text.Encoding.UTF8.GetString(rijndaelManagedDecrypt.TransformFinalBlock(buffer, 0, buffer.Length))
                Return decrypt
            Catch ez As Exception
                Return ""
            Finally
                rijndaelManaged.Clear()
                sha256CryptoServiceProvider.Clear()
            End Try
        End If
    End Function
    'ESTAMOS CAMABIANDO EL CBC POR EL EBC. ESTO SE USA PARA PAGOS EN CAJAS, CREDIMATICOS, ETC. PARA OPERACIONES QUE NO SON SUSCEPTIBLES A ATAQUES
    Public Function Encrypt_ECB(ByVal plaintext As String) As String
        Dim aes As New System.Security.Cryptography.RijndaelManaged()
        Dim aesKey = New System.Text.UTF8Encoding().GetBytes(keyEcb)

        Try
            aes.Key = aesKey
            aes.Mode = System.Security.Cryptography.CipherMode.ECB
            Dim desEncrypter = aes.CreateEncryptor()
            Dim buffer = System.Text.Encoding.UTF8.GetBytes(plaintext)

            Return Convert.ToBase64String(desEncrypter.TransformFinalBlock(buffer, 0, buffer.Length))
        Catch ez As Exception
            Throw
        End Try

    End Function
    'ESTAMOS CAMABIANDO EL CBC POR EL EBC. ESTO SE USA PARA PAGOS EN CAJAS, CREDIMATICOS, ETC. PARA OPERACIONES QUE NO SON SUSCEPTIBLES A ATAQUES
    Public Function Decrypt_ECB(ByVal ciphertext As String) As String
        Dim aes As New System.Security.Cryptography.RijndaelManaged()
        Dim aesKey = New System.Text.UTF8Encoding().GetBytes(keyEcb)

        Try
            aes.Key = aesKey
            aes.Mode = System.Security.Cryptography.CipherMode.ECB
            Dim desEncrypter = aes.CreateDecryptor()
            Dim buffer = Convert.FromBase64String(ciphertext)

            Return System.Text.Encoding.UTF8.GetString(desEncrypter.TransformFinalBlock(buffer, 0, buffer.Length))
        Catch ez As Exception
            Throw
        End Try
    End Function
End Class
