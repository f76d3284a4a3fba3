Imports System.Security.Cryptography
Imports System.Text

Public Class AES_Encryption

    ''' <summary>
    ''' Passphrase whose ASCII bytes are hashed with SHA-256 on every call, giving the 32-byte AES
    ''' key that Encrypt and Decrypt share.
    ''' </summary>
    Private key As String

    Public Sub New(ByVal strKey As String)
        key = strKey
    End Sub

    ''' <summary>
    ''' Returns Base64(IV) directly followed by Base64(ciphertext), with no separator, and an empty
    ''' string on any exception.
    ''' </summary>
    Public Function Encrypt(ByVal plaintext As String) As String
        Dim aes As New RijndaelManaged()
        Dim sha256 As New SHA256Cng()
        Try
            ' A new random IV is made on each call, so the same plaintext encrypts differently
            ' each time. With the default 128-bit block, the 16-byte IV Base64-encodes to 24
            ' characters ending in "==".
            aes.GenerateIV()
            aes.Key = sha256.ComputeHash(Encoding.ASCII.GetBytes(key))
            aes.Mode = CipherMode.CBC
            Using DESEncrypter As ICryptoTransform = aes.CreateEncryptor()
                Dim Buffer As Byte() = Encoding.UTF8.GetBytes(plaintext)
                Dim str = Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
                Return Convert.ToBase64String(aes.IV) & Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            End Using
        Catch ex As Exception
            Return ""
        Finally
            aes.Clear()
            sha256.Clear()
        End Try
    End Function

    Public Function Decrypt(ByVal ciphertext As String) As String
        Dim aes As New RijndaelManaged()
        Dim sha256 As New SHA256Cng()
        Dim iv As String = "" ' vector de inicializacion

        Try

            ' Splitting on "==" separates the IV from the ciphertext. If the ciphertext's Base64
            ' also ends in "==" (its byte length leaves remainder 1 mod 3, e.g. 16 bytes), there
            ' are three parts with an empty last one, so that padding is put back.
            Dim ARRcipherText() As String = ciphertext.Split(New String() {"=="}, StringSplitOptions.None)
            iv = ARRcipherText(0) & "=="
            ciphertext = If(ARRcipherText.Length = 3, ARRcipherText(1) & "==", ARRcipherText(1))

            aes.Key = sha256.ComputeHash(Encoding.ASCII.GetBytes(key))
            aes.IV = Convert.FromBase64String(iv)
            aes.Mode = CipherMode.CBC
            Using DESDecrypter As ICryptoTransform = aes.CreateDecryptor()
                Dim Buffer As Byte() = Convert.FromBase64String(ciphertext)
                Return Encoding.UTF8.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            End Using
        Catch ex As Exception
            Return ""
        Finally
            aes.Clear()
            sha256.Clear()
        End Try
    End Function

End Class
