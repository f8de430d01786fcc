Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Friend Class TripleDES
    ''' <summary>
    ''' A 24-byte key selects three-key Triple DES. Decrypt uses this same key and IV, so output
    ''' from Encrypt decrypts only while both arrays stay unchanged.
    ''' </summary>
    Private key As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, _
             15, 16, 17, 18, 19, 20, 21, 22, 23, 24}

    ''' <summary>
    ''' Eight bytes, one Triple DES block, as the default CBC mode requires.
    ''' </summary>
    Private iv As Byte() = {65, 111, 68, 26, 69, 178, 201, 219}

    ' ---- Encrypt a string into a byte array ----
    Friend Function Encrypt(ByVal plainText As String) As Byte()
        ' convert to a byte array
        Dim enc As New UTF8Encoding()
        Dim plainBytes() As Byte = _
         enc.GetBytes(plainText)

        Dim cryptic As New TripleDESCryptoServiceProvider()
        Dim encryptor As ICryptoTransform = _
         cryptic.CreateEncryptor(key, iv)

        Dim mStream As New MemoryStream()
        ' Transform the bytes in the memory stream
        ' using the Crypto Stream
        ' updates the memory stream with the 
        ' encrypted result
        Dim encryptStream As New _
         CryptoStream(mStream, _
         encryptor, CryptoStreamMode.Write)
        encryptStream.Write(plainBytes, 0, _
         plainBytes.Length)
        ' Writes the padded final block, without which the last partial block is lost. With
        ' default PKCS7 padding, 5 input bytes give 8 and 8 give 16.
        encryptStream.FlushFinalBlock()

        ' Read the encrypted bytes from the memory stream
        mStream.Position = 0
        ' Read before Close, because closing the CryptoStream also closes mStream.
        Dim encrypted(CInt(mStream.Length - 1)) As Byte
        mStream.Read(encrypted, 0, CInt(mStream.Length))
        encryptStream.Close()

        ' return the encrypted bytes
        Return encrypted
    End Function

    ' ---- Decrypt a byte array into a string ----
    Friend Function Decrypt(ByVal inputInBytes As Byte()) As String
        Dim enc As New UTF8Encoding()

        Dim cryptic As New TripleDESCryptoServiceProvider()
        Dim decryptor As ICryptoTransform = _
         cryptic.CreateDecryptor(key, iv)

        Dim mStream As New MemoryStream()
        ' Transform the bytes in the memory stream
        ' using the Crypto Stream
        ' updates the memory stream with the 
        ' plaintext ( decrypted version )
        Dim decryptStream As New _
         CryptoStream(mStream, _
         decryptor, CryptoStreamMode.Write)
        decryptStream.Write(inputInBytes, 0, _
         inputInBytes.Length)
        ' A wrong key or altered input fails the padding check here and throws.
        decryptStream.FlushFinalBlock()

        ' Read the decrypted plain text from the mem stream
        mStream.Position = 0
        ' Encrypting "" gives 8 bytes that decrypt to zero bytes, so this array has upper bound -1
        ' and is empty.
        Dim plainBytes(CInt(mStream.Length - 1)) As Byte
        mStream.Read(plainBytes, 0, CInt(mStream.Length))
        decryptStream.Close()

        ' Now convert the array to a string of plain text
        Dim utfEncode As New UTF8Encoding()
        Return utfEncode.GetString(plainBytes)
    End Function

End Class
