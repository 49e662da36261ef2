Imports System.Management
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO

Module AstroUtil

    ''' <summary>
    ''' Retrieve the processor id (serial ID) of the first processor.
    ''' </summary>
    ''' <returns>The Processor ID, or an empty string on failure.</returns>
    Function GetProcessorId() As String
        Try
            Dim query As New Management.ManagementObjectSearcher(
                "Select ProcessorId From Win32_processor")
            Dim queryCollection As Management.ManagementObjectCollection = query.Get()
            Dim m_Value As String = String.Empty
            Dim mio As ManagementObject

            For Each mio In queryCollection
                m_Value = mio("ProcessorId").ToString()
                Exit For
            Next mio

            m_Value = If(m_Value = "", "0", m_Value)
            Return (m_Value)
        Catch
            Return (String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Retrieve the serial number of the first physical drive.
    ''' </summary>
    ''' <returns>The ID, or an empty string on failure.</returns>
    Function GetHardDiskId() As String
        Try
            Dim serialNumber As String = String.Empty
            Dim query = New Management.ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMedia")
            Dim collection As ManagementObjectCollection = query.Get()
            For Each mo As ManagementObject In collection
                Dim tag As String = mo("Tag").ToString()
                If tag.EndsWith("PHYSICALDRIVE0") Then
                    serialNumber = mo("SerialNumber").ToString()
                    Exit For
                End If
            Next
            Return serialNumber
        Catch
            Return (String.Empty)
        End Try
    End Function

    Private ReadOnly _charArray As Char() = _charList.ToCharArray()
    Private Const _charList As String = "123456789ABCDEFGH"

    ''' <summary>
    ''' http://stackoverflow.com/questions/4289912/convert-a-very-large-decimal-to-shortest-string
    ''' </summary>
    Public Function Encode(input As ULong) As String
        Dim value As New StringBuilder()

        Do
            value.Append(_charArray(CInt((input Mod CULng(_charList.Length)))))
            input = CULng((input / CULng(_charList.Length)))
        Loop While input <> 0
        Return Reverse(value.ToString())
    End Function

    Public Function Reverse(s As String) As String
        Dim charArray As Char() = s.ToCharArray()
        Array.Reverse(charArray)
        Return New [String](charArray)
    End Function

    Public Class RijndaelSimple
        Public Sub New()
        End Sub
        Public Shared Function Encrypt(plainText As String, passPhrase As String, saltValue As String,
                                       hashAlgorithm As String, passwordIterations As Integer, initVector As String,
                                       keySize As Integer) As String
            ' Convert strings defining encryption key characteristics into byte arrays.
            Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
            Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)

            ' Convert our plaintext into a byte array.
            Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(plainText)

            ' First, we must create a password, from which the key will be derived.
            ' This password will be generated from the specified passphrase and 
            ' salt value. The password will be created using the specified hash 
            ' algorithm. Password creation can be done in several iterations.
            Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)

            '// Use the password to generate pseudo-random bytes for the encryption
            '// key. Specify the size of the key in bytes (instead of bits).
            Dim keyBytes As Byte() = password.GetBytes((keySize/8))

            '// Create uninitialized Rijndael encryption object.
            Dim symmetricKey As New RijndaelManaged()

            '// It is reasonable to set encryption mode to Cipher Block Chaining
            '// (CBC). Use default options for other symmetric key parameters.
            symmetricKey.Mode = CipherMode.CBC

            '// Generate encryptor from the existing key bytes and initialization 
            '// vector. Key size will be defined based on the number of the key 
            '// bytes.
            Dim encryptor As ICryptoTransform = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)

            '// Define memory stream which will be used to hold encrypted data.
            Dim memoryStream As New MemoryStream()

            '// Define cryptographic stream (Write mode for encryption).
            Dim cryptoStream As New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)

            '// Start encrypting.
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)

            '// Finish encrypting.
            cryptoStream.FlushFinalBlock()

            '// Convert our encrypted data from a memory stream into a byte array.
            Dim cipherTextBytes As Byte() = memoryStream.ToArray()

            '// Close both streams.
            memoryStream.Close()
            cryptoStream.Close()

            '// Convert encrypted data into a base64-encoded string.
            Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)

            '// Return encrypted string.
            Return cipherText
        End Function

        Public Shared Function Decrypt(cipherText As String, passPhrase As String, saltValue As String,
                                       hashAlgorithm As String, passwordIterations As Integer, initVector As String,
                                       keySize As Integer) As String
            ' Convert strings defining encryption key characteristics into byte arrays.
            Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
            Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)

            ' Convert our ciphertext into a byte array.
            Dim cipherTextBytes As Byte() = Convert.FromBase64String(cipherText)

            ' First, we must create a password, from which the key will be 
            ' derived. This password will be generated from the specified 
            ' passphrase and salt value. The password will be created using
            ' the specified hash algorithm. Password creation can be done in
            ' several iterations.
            Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes,
                                                    hashAlgorithm, passwordIterations)

            ' Use the password to generate pseudo-random bytes for the encryption
            ' key. Specify the size of the key in bytes (instead of bits).
            Dim keyBytes As Byte() = password.GetBytes((keySize/8))

            ' Create uninitialized Rijndael encryption object.
            Dim symmetricKey As New RijndaelManaged()

            ' It is reasonable to set encryption mode to Cipher Block Chaining
            ' (CBC). Use default options for other symmetric key parameters.
            symmetricKey.Mode = CipherMode.CBC

            ' Generate decryptor from the existing key bytes and initialization 
            ' vector. Key size will be defined based on the number of the key 
            ' bytes.
            Dim decryptor As ICryptoTransform = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)

            ' Define memory stream which will be used to hold encrypted data.
            Dim memoryStream As New MemoryStream(cipherTextBytes)

            ' Define cryptographic stream (Read mode for decryption).
            Dim cryptoStream As New CryptoStream(memoryStream, decryptor,
                                                 CryptoStreamMode.Read)

            ' Since at this point we don't know what the size of decrypted data
            ' will be, allocate the buffer long enough to hold ciphertext;
            ' plaintext is never longer than ciphertext.
            Dim plainTextBytes As Byte() = New Byte(cipherTextBytes.Length) {}

            ' Start decrypting.
            Dim decryptedByteCount As Integer = cryptoStream.Read(plainTextBytes, 0,
                                                                  plainTextBytes.Length)

            ' Close both streams.
            memoryStream.Close()
            cryptoStream.Close()

            ' Convert decrypted data into a string. 
            ' Let us assume that the original plaintext string was UTF8-encoded.
            Dim plainText As String = Encoding.UTF8.GetString(plainTextBytes, 0,
                                                              decryptedByteCount)

            ' Return decrypted string.
            Return plainText
        End Function
    End Class

End Module
