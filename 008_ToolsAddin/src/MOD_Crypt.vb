Imports System.IO
Imports System.Security.Cryptography

Module MOD_Crypt

    ''' <summary>simple password, length must be 8 characters</summary>
    Private Const Password As String = "CHANGEME"

    ''' <summary>ecncrypt the given text and return result</summary>
    ''' <param name="PlainText">plain text to encrypt</param>
    ''' <returns>encrypted text</returns>
    Public Function CryptText(ByVal PlainText As String) As String
        Dim PwText As String
        Dim saltValueBytes() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        'change the order of the chars in the password
        PwText = RString(Password)
        ' create needed class
        Dim aesProvider As New AesManaged
        'Extract the key
        Dim pdb As New Rfc2898DeriveBytes(PwText, saltValueBytes)
        aesProvider.Key = pdb.GetBytes(aesProvider.Key.Length)
        'and the initial vector
        aesProvider.IV = pdb.GetBytes(aesProvider.IV.Length)
        Dim memoryStream As New MemoryStream
        Dim cryptoStream As New CryptoStream(memoryStream, aesProvider.CreateEncryptor, CryptoStreamMode.Write)
        ''Prepare package to encrypt
        Dim plainTextBytes() As Byte = Text.Encoding.UTF8.GetBytes(PlainText)
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        cryptoStream.Close()
        Return Convert.ToBase64String(memoryStream.ToArray)
    End Function

    ''' <summary>decrypt the given string
    ''' </summary>
    ''' <param name="CryptedText">encrypted text</param>
    ''' <returns>plain text</returns>
    Public Function DecryptText(ByVal CryptedText As String) As String
        Dim PwText As String
        Dim saltValueBytes() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        'change the order of the chars in the password
        PwText = RString(Password)
        ' create needed class
        Dim aesProvider As New AesManaged
        'Extract the key
        Dim pdb As New Rfc2898DeriveBytes(PwText, saltValueBytes)
        aesProvider.Key = pdb.GetBytes(aesProvider.Key.Length)
        'and the initial vector
        aesProvider.IV = pdb.GetBytes(aesProvider.IV.Length)
        Dim memoryStream As New MemoryStream
        Dim cryptoStream As New CryptoStream(memoryStream, aesProvider.CreateDecryptor, CryptoStreamMode.Write)
        Try
            Dim cipherTextBytes() As Byte = Convert.FromBase64String(CryptedText)
            cryptoStream.Write(cipherTextBytes, 0, cipherTextBytes.Length)
            cryptoStream.Close()
            Return Text.Encoding.UTF8.GetString(memoryStream.ToArray)
        Catch
            Return "*****"
        End Try
    End Function

    Private Function RString(ByVal StrIn As String) As String
        Dim sOut As String = ""
        Dim isz As Integer = StrIn.Length
        For i = 1 To isz
            sOut &= StrIn.Chars(isz - i)
        Next
        Return sOut
    End Function
End Module
