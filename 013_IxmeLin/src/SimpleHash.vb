Imports System.Security.Cryptography
Imports System.Text

#Region "SimpleHash"
''' <summary>
''' Generates and verifies hash values using the specified common hashing
''' algorithm (MD5, SHA1, SHA256, SHA384, or SHA512).
''' </summary>
''' <remarks>
''' This code allows you to generate and verify hashes using a number of
''' hashing algorithms used commonly in .NET applications.
''' <para>
''' Hash values are often used as a form of fingerprints for blocks of data.
''' Hash functions are similar to checksums, except that it is nearly
''' impossible to find two sets of data that would result in the same hash
''' value. Popular uses of hash values include message integrity checks, code
''' tampering detection, and storage of personal passwords in databases. Lists
''' of personal passwords should <b>never</b> be stored for verification
''' purposes; instead, the lists should store hash values, and when a password
''' needs to be verified, the hash value should be computed and compared to
''' the value in the password list. That way even if (<b>when</b>) the
''' password list gets stolen, the intruder will still not be able to find out
''' the original passwords. (When storing passwords in the database, it is a
''' good idea to add a randomly generated value called "salt" to every password
''' before computing the hash value. Salts should be unique for every
''' user. During verification, the same salt should be appended to the password
''' before computing its hash value.)
''' </para>
''' </remarks>
Public Class SimpleHash

#Region "Static functions"

    ''' <summary>
    ''' Computes a hash value for the specified plain text value and returns
    ''' the result as a base64-encoded string.
    ''' </summary>
    ''' <param name="plainText">
    ''' Plaintext value to be hashed. The function does not check whether
    ''' this parameter is a null reference.
    ''' </param>
    ''' <param name="hashAlgorithm">
    ''' Name of hashing algorithm. Can be either "MD5", "SHA1", "SHA256",
    ''' "SHA384", or "SHA512) (if any other value is specified, MD5 hashing
    ''' algorithm will be used).
    ''' </param>
    ''' <param name="saltBytes">
    ''' Salt bytes. This parameter can be null, in which case a random salt
    ''' value will be generated.
    ''' </param>
    ''' <returns>
    ''' Computed hash value formatted as a base64-encoded string.
    ''' </returns>
    Public Shared Function ComputeHash(plainText As String, hashAlgorithm As String, saltBytes() As Byte) As String
        ' If salt is not specified, generate it on the fly.
        If (saltBytes Is Nothing) Then

            ' Define min and max salt sizes.
            Dim minSaltSize As Integer = 32
            Dim maxSaltSize As Integer = 32

            ' Generate a random number for the size of the salt.
            Dim random As Random = New Random()
            Dim saltSize As Integer = random.Next(minSaltSize, maxSaltSize)

            ' Allocate a byte array, which will hold the salt.
            saltBytes = New Byte(saltSize - 1) {}

            ' Initialize a random number generator.
            Using rng As RNGCryptoServiceProvider = New RNGCryptoServiceProvider()

                ' Fill the salt with cryptographically strong byte values.
                rng.GetNonZeroBytes(saltBytes)
            End Using
        End If

        ' Convert plain text into a byte array.
        Dim plainTextBytes() As Byte = Encoding.UTF8.GetBytes(plainText)

        ' Allocate array, which will hold plain text and salt.
        Dim plainTextWithSaltBytes() As Byte =
                New Byte(plainTextBytes.Length + saltBytes.Length - 1) {}

        ' Copy plain text bytes into resulting array.
        Dim i As Integer
        For i = 0 To plainTextBytes.Length - 1
            plainTextWithSaltBytes(i) = plainTextBytes(i)
        Next

        ' Append salt bytes to the resulting array.
        For i = 0 To saltBytes.Length - 1
            plainTextWithSaltBytes(plainTextBytes.Length + i) = saltBytes(i)
        Next

        ' Because we support multiple hashing algorithms, we must define
        ' hash object as a common (abstract) base class. We will specify the
        ' actual hashing algorithm class later during object creation.
        Dim hash As HashAlgorithm

        ' Make sure hashing algorithm name is specified.
        If (hashAlgorithm Is Nothing) Then
            hashAlgorithm = ""
        End If

        ' Initialize appropriate hashing algorithm class.
        Select Case (hashAlgorithm.ToUpper())
            Case "SHA1"
                hash = New SHA1Managed()
            Case "SHA256"
                hash = New SHA256Managed()
            Case "SHA384"
                hash = New SHA384Managed()
            Case "SHA512"
                hash = New SHA512Managed()
            Case Else
                hash = New MD5CryptoServiceProvider()
        End Select

        ' Compute hash value of our plain text with appended salt.
        Dim hashBytes() As Byte = hash.ComputeHash(plainTextWithSaltBytes)
        hash.Clear()

        ' Create array which will hold hash and original salt bytes.
        Dim hashWithSaltBytes() As Byte =
                                New Byte(hashBytes.Length + saltBytes.Length - 1) {}

        ' Copy hash bytes into resulting array.
        ' Append salt bytes to the result.
        For i = 0 To hashBytes.Length - 1
            hashWithSaltBytes(i) = hashBytes(i)
        Next

        For i = 0 To saltBytes.Length - 1
            hashWithSaltBytes(hashBytes.Length + i) = saltBytes(i)
        Next

        ' Convert result into a base64-encoded string.
        Dim hashValue As String = Convert.ToBase64String(hashWithSaltBytes)

        ' Return the result.
        Return hashValue

    End Function

    ''' <summary>
    ''' Compares a hash of the specified plain text value to a given hash
    ''' value. Plain text is hashed with the same salt value as the original
    ''' hash.
    ''' </summary>
    ''' <param name="plainText">
    ''' Plain text to be verified against the specified hash. The function
    ''' does not check whether this parameter is a null reference.
    ''' </param>
    ''' <param name="hashAlgorithm">
    ''' Name of hashing algorithm. Can be either "MD5", "SHA1", "SHA256",
    ''' "SHA384", or "SHA512) (if any other value is specified, MD5 hashing
    ''' algorithm will be used).
    ''' </param>
    ''' <param name="hashValue">
    ''' Base64-encoded hash value produced by ComputeHash function. This value
    ''' includes the original salt appended to it.
    ''' </param>
    ''' <returns>
    ''' If computed hash mathes the specified hash value, the return values is
    ''' true; otherwise, the function returns false.
    ''' </returns>
    ''' <remarks>
    ''' This function does not check whether parameter <paramref name="hashValue"/>.
    ''' is a valid base64-encoded value. If it is not, the function will throw
    ''' an exception. If all you have is a string, the best way to callt this
    ''' function is to enclose it in the try/catch block to avoid run-time
    ''' errors.
    ''' </remarks>
    Public Shared Function VerifyHash(plainText As String, hashAlgorithm As String, hashValue As String) As Boolean
        Try

            ' Convert base64-encoded hash value into a byte array.
            Dim hashWithSaltBytes() As Byte = Convert.FromBase64String(hashValue)

            ' We must know size of hash (without salt).
            Dim hashSizeInBits As Integer, hashSizeInBytes As Integer

            ' Make sure hashing algorithm name is specified.
            If (hashAlgorithm Is Nothing) Then
                hashAlgorithm = ""
            End If

            ' Size of hash is based on the specified algorithm.
            Select Case (hashAlgorithm.ToUpper())
                Case "SHA1"
                    hashSizeInBits = 160
                Case "SHA256"
                    hashSizeInBits = 256
                Case "SHA384"
                    hashSizeInBits = 384
                Case "SHA512"
                    hashSizeInBits = 512
                Case Else
                    hashSizeInBits = 128 ' Must be 128 bits.
            End Select

            ' Convert size of hash from bits to bytes.
            hashSizeInBytes = CInt(hashSizeInBits / 8)

            ' Make sure that the specified hash value is long enough.
            If (hashWithSaltBytes.Length < hashSizeInBytes) Then
                Return False
            End If

            ' Allocate array to hold original salt bytes retrieved from hash.
            Dim saltBytes(hashWithSaltBytes.Length _
                - hashSizeInBytes - 1) As Byte

            ' Copy salt from the end of the hash to the new array.
            For i As Integer = 0 To saltBytes.Length - 1
                saltBytes(i) = hashWithSaltBytes(hashSizeInBytes + i)
            Next

            ' Compute a new hash string.
            Dim expectedHashString As String _
                                = ComputeHash(plainText, hashAlgorithm, saltBytes)

            ' If the computed hash matches the specified hash,
            ' the plain text value must be correct.
            Return (hashValue = expectedHashString)
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region
End Class
#End Region
