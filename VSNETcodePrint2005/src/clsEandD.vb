Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Decrypts Base64 text with Rijndael in CBC mode and decodes the result as UTF-8.
''' </summary>
Friend Class clsEandD

    Friend Shared Function Decrypt(ByVal cipherText As String, ByVal KeyBytes As Byte(), ByVal saltValue As String, ByVal initVector As String) As String

        ' ASCII gives one byte per character, so a 16-character initVector yields the 16-byte IV
        ' that the default 128-bit block size requires. Other lengths throw.
        Dim initialVectorBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(saltValue)
        Dim CipherBytes As Byte()
        ' Throws FormatException if cipherText is not valid Base64.
        CipherBytes = Convert.FromBase64String(cipherText)

        ' Initialize the Rijndael Key object.
        Dim symmetricKey As New System.Security.Cryptography.RijndaelManaged()

        ' Set the cipher mode.
        symmetricKey.Mode = CipherMode.CBC

        ' Create the decryptor object.
        Dim Decryptor As ICryptoTransform

        ' KeyBytes must be a valid Rijndael key length (16, 24 or 32 bytes).
        Decryptor = symmetricKey.CreateDecryptor(KeyBytes, initialVectorBytes)

        Dim memoryStream As New System.IO.MemoryStream(CipherBytes)

        Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, _
                                                Decryptor, _
                                                CryptoStreamMode.Read)

        ' Since at this point we don't know what the size of decrypted data
        ' will be, allocate the buffer long enough to hold ciphertext;
        ' plaintext is never longer than ciphertext.
        Dim plainTextBytes(CipherBytes.Length) As Byte

        ' Start decrypting.
        Dim decryptedByteCount As Integer = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)

        ' Close both streams.
        memoryStream.Close()
        cryptoStream.Close()

        ' Convert decrypted data into a string. 
        ' Let us assume that the original plaintext string was UTF8-encoded.
        Dim plainText As String = System.Text.Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)

        ' Return decrypted string.
        Return plainText

    End Function

End Class
