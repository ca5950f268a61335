' Turns encoded inputs back into usable values: numbered string names, colours from HTML-style
' text, the temp folder path, and Base64 text encrypted with AES in CBC mode, decoded as UTF-8.
' The methods share no state and can be called in any order.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace PrintPreview

    Friend NotInheritable Class StringDecryptor

        ' Stands for a hidden string: the text is made from the numbers that name it.
        Friend Shared Function LookupString(ByVal key As Integer, ByVal anchor As Type, ByVal id As Integer) As String
            ' With key 5 and id 3, 3 Xor 5 is 6, so the result is "s6".
            Return "s" & (id Xor key)
        End Function

        ''' <summary>
        ''' A colour given by name or as #RRGGBB.
        ''' </summary>
        Friend Shared Function ParseColor(ByVal value As String, ByVal key1 As Integer, ByVal key2 As Integer) As System.Drawing.Color
            Return System.Drawing.ColorTranslator.FromHtml(value)
        End Function

        Friend Shared Function GetTempDirectory(ByVal key1 As Integer, ByVal key2 As Integer) As String
            Return Path.GetTempPath()
        End Function

        Friend Shared Function DecryptAes(ByVal cipherText As String, ByVal key() As Byte, ByVal phrase As String, ByVal ivText As String) As String
            ' The IV text must give 16 ASCII bytes to match Rijndael's default block size, and the
            ' key must be 16, 24 or 32 bytes, or CreateDecryptor throws.
            Dim ivBytes = Encoding.ASCII.GetBytes(ivText)
            Dim phraseBytes = Encoding.ASCII.GetBytes(phrase)

            Dim cipherData = Convert.FromBase64String(cipherText)
            Dim aes As RijndaelManaged = New RijndaelManaged
            aes.Mode = CipherMode.CBC

            Dim crypto = aes.CreateDecryptor(key, ivBytes)

            Dim memStream = New MemoryStream(cipherData)
            Dim cryptoStream = New CryptoStream(memStream, crypto, CryptoStreamMode.Read)

            ' The VB bound makes Length + 1 elements; unpadded plaintext is never longer than the
            ' ciphertext, so it fits.
            Dim plainDataTemp(cipherData.Length) As Byte
            Dim decryptedByteCount = cryptoStream.Read(plainDataTemp, 0, plainDataTemp.Length)

            memStream.Close()
            cryptoStream.Close()

            ' Only the bytes actually read are decoded, so the spare zero bytes at the end of the
            ' buffer are left out.
            Return Encoding.UTF8.GetString(plainDataTemp, 0, decryptedByteCount)
        End Function

    End Class

End Namespace
