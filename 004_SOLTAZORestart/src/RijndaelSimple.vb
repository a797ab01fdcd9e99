Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Symmetric string encryption helpers: text is encrypted with Rijndael in CBC mode under a key
''' derived from a passphrase, and returned as Base64. Decrypt only recovers the text when it gets
''' the same passphrase, salt, hash name, iteration count, IV and key size used by Encrypt. Both
''' methods return Nothing on any exception instead of throwing, so callers must check for Nothing.
''' </summary>
Public Class RijndaelSimple
    Public Shared Function Encrypt(ByVal plainText As String, _
                             ByVal passPhrase As String, _
                             ByVal saltValue As String, _
                             ByVal hashAlgorithm As String, _
                             ByVal passwordIterations As Integer, _
                             ByVal initVector As String, _
                             ByVal keySize As Integer) As String
        Try
            Dim initVectorBytes As Byte()

            ' The IV and salt are taken as ASCII bytes. The IV must be 16 bytes to match
            ' RijndaelManaged's default 128-bit block, or CreateEncryptor throws and Nothing is
            ' returned.
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

            Dim plainTextBytes As Byte()
            ' Plain text is encoded as UTF-8 so non-ASCII characters survive, and Decrypt decodes
            ' with UTF-8 to match.
            plainTextBytes = Encoding.UTF8.GetBytes(plainText)

            Dim password As New PasswordDeriveBytes(passPhrase, _
                        saltValueBytes, hashAlgorithm, passwordIterations)

            Dim keyBytes As Byte()
            ' keySize is in bits, so 256 gives CInt(256 / 8) = 32 key bytes, and 192 gives 24.
            keyBytes = password.GetBytes(CInt(keySize / 8))

            Dim symmetricKey As New RijndaelManaged()
            ' CBC chains each block to the previous one, starting from the IV, so Decrypt must use
            ' the identical IV.
            symmetricKey.Mode = CipherMode.CBC

            Dim encryptor As ICryptoTransform
            encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)

            Dim memoryStream As New MemoryStream()
            Dim cryptoStream As New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)

            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)

            ' This pads and writes the last block; without it the tail is missing from
            ' memoryStream. With the default PKCS7 padding, 5 input bytes become 16 and 16 become
            ' 32.
            cryptoStream.FlushFinalBlock()

            Dim cipherTextBytes As Byte()
            ' The bytes are copied out before the streams are closed.
            cipherTextBytes = memoryStream.ToArray()

            memoryStream.Close()
            cryptoStream.Close()

            Dim cipherText As String
            ' Base64 keeps the ciphertext storable as text, so 16 bytes become 24 characters.
            cipherText = Convert.ToBase64String(cipherTextBytes)

            Return cipherText
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Decrypt(ByVal cipherText As String, _
                                ByVal passPhrase As String, _
                                ByVal saltValue As String, _
                                ByVal hashAlgorithm As String, _
                                ByVal passwordIterations As Integer, _
                                ByVal initVector As String, _
                                ByVal keySize As Integer) As String
        Try
            Dim initVectorBytes As Byte()
            Dim saltValueBytes As Byte()
            Dim cipherTextBytes As Byte()
            Dim password As PasswordDeriveBytes
            Dim keyBytes As Byte()
            Dim symmetricKey As RijndaelManaged
            Dim decryptor As ICryptoTransform
            Dim memoryStream As MemoryStream
            Dim cryptoStream As CryptoStream
            Dim plainTextBytes As Byte()
            Dim decryptedByteCount As Integer
            Dim plainText As String

            initVectorBytes = Encoding.ASCII.GetBytes(initVector)
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
            ' Malformed Base64 throws here and ends in the Nothing return.
            cipherTextBytes = Convert.FromBase64String(cipherText)

            password = New PasswordDeriveBytes(passPhrase, _
                    saltValueBytes, hashAlgorithm, passwordIterations)

            ' The key is derived exactly as in Encrypt, so the same inputs give the same key.
            keyBytes = password.GetBytes(CInt(keySize / 8))

            symmetricKey = New RijndaelManaged()
            symmetricKey.Mode = CipherMode.CBC

            decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)

            memoryStream = New MemoryStream(cipherTextBytes)

            cryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)

            ' VB array bounds are inclusive, so this holds cipherTextBytes.Length + 1 bytes.
            ' Unpadded plaintext is shorter than its ciphertext, so it fits.
            plainTextBytes = New Byte(cipherTextBytes.Length) {}

            ' Only decryptedByteCount bytes are decoded below, so the unused zero bytes at the end
            ' of the buffer are ignored. A padding mismatch from a wrong key or IV throws and is
            ' caught.
            decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)

            memoryStream.Close()
            cryptoStream.Close()

            plainText = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
            ' An empty decrypted result is returned as "", leaving Nothing to mean failure.
            If plainText = vbNullString Then
                Select Case 1
                    Case 1
                        plainText = ""
                End Select
            End If

            Return plainText
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
