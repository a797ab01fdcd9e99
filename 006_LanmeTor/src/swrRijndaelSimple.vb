#Region "Encryption Namespaces - Used to both encrypt and decrypt"
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
#End Region

''' <summary>
''' Encrypts strings with Rijndael in CBC mode and returns Base64, and Decrypt reverses this. Both
''' methods derive the key the same way. PasswordDeriveBytes expands the pass phrase and the ASCII
''' salt with the named hash and iteration count, and keySize/8 bytes are taken from it. The ASCII
''' bytes of initVector serve as the IV. Decrypt therefore reverses Encrypt only when given
''' identical parameters. encryption_variables holds the shared values that common_xfer passes to
''' Encrypt.
''' </summary>
Public Class RijndaelSimple

#Region "Encrypt FUnction"
    Public Shared Function Encrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Try
            Dim initVectorBytes As Byte()
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

            Dim PlainTextBytes As Byte()
            PlainTextBytes = Encoding.UTF8.GetBytes(plainText)


            Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)

            Dim KeyBytes As Byte()
            ' keySize is in bits, so 256 yields 32 key bytes. The Double from the division is
            ' implicitly converted to Integer.
            KeyBytes = password.GetBytes(keySize / 8)

            Dim symmetricKey As New RijndaelManaged()
            symmetricKey.Mode = CipherMode.CBC

            Dim encryptor As ICryptoTransform

            ' With the default 128-bit block size the IV must be 16 bytes, which the 16 ASCII
            ' characters of initVector supply.
            encryptor = symmetricKey.CreateEncryptor(KeyBytes, initVectorBytes)

            Dim memoryStream As MemoryStream
            memoryStream = New MemoryStream()

            Dim cryptoStream As CryptoStream
            cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
            cryptoStream.Write(PlainTextBytes, 0, PlainTextBytes.Length)
            ' FlushFinalBlock pads and writes the last block, and without it memoryStream would
            ' lack the final ciphertext bytes.
            cryptoStream.FlushFinalBlock()

            Dim cipherTextBytes As Byte()
            cipherTextBytes = memoryStream.ToArray()
            memoryStream.Close()
            cryptoStream.Close()

            Dim cipherText As String
            cipherText = Convert.ToBase64String(cipherTextBytes)

            Return cipherText
        Catch ex As Exception
        End Try
    End Function
#End Region

#Region "Decrypt Function"
    Public Shared Function Decrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Dim initVectorBytes As Byte()
        Try
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)

            Dim CipherTextBytes As Byte()
            CipherTextBytes = Convert.FromBase64String(cipherText)

            Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm,
              passwordIterations)

            Dim KeyBytes As Byte()
            KeyBytes = password.GetBytes(keySize / 8)

            Dim symmetricKey As New RijndaelManaged()

            symmetricKey.Mode = CipherMode.CBC

            Dim decryptor As ICryptoTransform
            decryptor = symmetricKey.CreateDecryptor(KeyBytes, initVectorBytes)


            Dim memoryStream As New MemoryStream(CipherTextBytes)

            Dim cryptoStream As _
                 New CryptoStream(memoryStream,
                                  decryptor,
                                  CryptoStreamMode.Read)

            Dim PlainTextBytes As Byte()
            ' Padded ciphertext is never shorter than its plaintext, so this buffer is large
            ' enough. DecryptedCount bounds what gets decoded.
            ReDim PlainTextBytes(CipherTextBytes.Length)

            Dim DecryptedCount As Integer
            DecryptedCount = cryptoStream.Read(PlainTextBytes, 0, PlainTextBytes.Length)

            memoryStream.Close()
            cryptoStream.Close()

            Dim plainText As String
            plainText = Encoding.UTF8.GetString(PlainTextBytes,
                                               0,
                                               DecryptedCount)

            ' In VB, an empty string compares equal to Nothing, so either result is returned as
            ' "".
            If plainText = Nothing Then
                plainText = ""
            End If

            Return plainText
        Catch ex As Exception
            ' Failures such as malformed Base64 or a padding error from mismatched parameters all
            ' yield an empty string.
            Return ""
        End Try
    End Function
#End Region

End Class

Public Class encryption_variables
    ''' <summary>
    ''' These fields are untyped Object values, converted with CStr and CInt where they are passed
    ''' in.
    ''' </summary>
    Public Shared passPhrase = "PASSPHRASE_PLACEHOLDER"
    Public Shared saltValue = "SALT_PLACEHOLDER"
    Public Shared hashAlgorithm = "SHA1"
    Public Shared passwordIterations = 5
    Public Shared initVector = "INIT_VECTOR_16CH"
    Public Shared keySize = 256
End Class
