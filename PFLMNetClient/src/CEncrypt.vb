Imports System.Security.Cryptography

''' <summary>
''' Two encrypt and decrypt pairs, each turning a string into UTF-8 bytes, then cipher bytes, then
''' Base64, and back again. Each call derives its key afresh from KEY_STRING, so text encrypted by
''' one instance decrypts in any other instance that uses the matching function of the same pair.
''' </summary>
Class CEncrypt
    Private Const KEY_STRING As String = "YOUR_ENCRYPTION_KEY"
    Private Const MS_DEFAULT_PROVIDER As String = "Microsoft Base Cryptographic Provider v1.0"
    Private Const MS_ENHANCED_PROVIDER As String = "Microsoft Enhanced Cryptographic Provider v1.0"

    Public Function EncryptEnhancedSHA1RC2(ByVal stringToEncrypt As String) As String
        Dim CspParams As New CspParameters(1, MS_ENHANCED_PROVIDER)
        Dim DeriveBytes As New PasswordDeriveBytes(KEY_STRING, Nothing, "SHA-1", 1, CspParams)
        Dim KeyMaterial As Byte()
        Dim EncryptedMaterial As Byte()
        Dim PlainText As Byte()

        ' The encrypt and decrypt functions of a pair build the same eight zero bytes, one block
        ' for both RC2 and TripleDES, and that is what lets one read the other's output.
        Dim IV As Byte() = New Byte(7) {}
        ' A keySize of 0 asks for the default key length. The PasswordDeriveBytes class compiled
        ' off Windows turns this into 16 bytes for RC2 and cuts the 20-byte SHA-1 hash down to
        ' those 16.
        KeyMaterial = DeriveBytes.CryptDeriveKey("RC2", "SHA1", 0, IV)

        Dim RC2 As New RC2CryptoServiceProvider
        RC2.Key = KeyMaterial
        RC2.IV = IV

        Dim RC2Encryptor As ICryptoTransform = RC2.CreateEncryptor

        ' Encrypt data.
        PlainText = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)
        ' The default PKCS7 padding always adds 1 to 8 bytes. A 5-byte input becomes 8 cipher
        ' bytes and 12 Base64 characters, and an empty string still yields 8 bytes.
        EncryptedMaterial = RC2Encryptor.TransformFinalBlock(PlainText, 0, PlainText.Length)

        ' Assigning to the function name sets the return value, and the Clear below still runs
        ' before returning.
        EncryptEnhancedSHA1RC2 = Convert.ToBase64String(EncryptedMaterial)

        ' Clean up.
        RC2.Clear()
    End Function

    ''' <summary>
    ''' Undoes EncryptEnhancedSHA1RC2. Input that is not Base64, or that has been cut short of a
    ''' whole block, throws rather than returning partial text.
    ''' </summary>
    Public Function DecryptEnhancedSHA1RC2(ByVal encryptedString As String) As String
        Dim CspParams As New CspParameters(1, MS_ENHANCED_PROVIDER)
        Dim DeriveBytes As New PasswordDeriveBytes(KEY_STRING, Nothing, "SHA-1", 1, CspParams)
        Dim KeyMaterial As Byte()
        Dim DecryptedMaterial As Byte()
        Dim PlainText As Byte()

        Dim IV As Byte() = New Byte(7) {}
        KeyMaterial = DeriveBytes.CryptDeriveKey("RC2", "SHA1", 0, IV)

        Dim RC2 As New RC2CryptoServiceProvider
        RC2.Key = KeyMaterial
        RC2.IV = IV

        Dim RC2Decryptor As ICryptoTransform = RC2.CreateDecryptor
        ' Despite its name, PlainText holds the cipher bytes here.
        PlainText = Convert.FromBase64String(encryptedString)

        ' Decrypt the data.
        DecryptedMaterial = RC2Decryptor.TransformFinalBlock(PlainText, 0, PlainText.Length)
        ' Decodes as UTF-8, the same encoding the encryption used.
        DecryptEnhancedSHA1RC2 = System.Text.Encoding.UTF8.GetString(DecryptedMaterial)

        ' Clean up.
        RC2.Clear()
    End Function

    ''' <summary>
    ''' MFLMServer uses this pair for every message it reads and writes.
    ''' </summary>
    Public Function EncryptEnhancedMD53DES(ByVal stringToEncrypt As String) As String
        Dim CspParams As New CspParameters(1, MS_ENHANCED_PROVIDER)
        Dim DeriveBytes As New PasswordDeriveBytes(KEY_STRING, Nothing, "MD5", 1, CspParams)
        Dim KeyMaterial As Byte()
        Dim EncryptedMaterial As Byte()
        Dim PlainText As Byte()

        Dim IV As Byte() = New Byte(7) {}
        ' MD5 gives only 16 bytes and TripleDES needs 24, so off Windows the key is stretched
        ' through the 0x36 and 0x5C buffers into 32 bytes and then cut to 24.
        KeyMaterial = DeriveBytes.CryptDeriveKey("TripleDES", "MD5", 0, IV)

        Dim TripleDES As New TripleDESCryptoServiceProvider
        TripleDES.Key = KeyMaterial
        TripleDES.IV = IV

        ' Indicate that we want to use Cipher Block Chaining (CBC) mode.
        TripleDES.Mode = CipherMode.CBC

        Dim TripleDESEncryptor As ICryptoTransform = TripleDES.CreateEncryptor

        ' Encrypt data.
        PlainText = System.Text.Encoding.UTF8.GetBytes(stringToEncrypt)
        ' The same padding rule holds here: the output is always a whole number of 8-byte blocks.
        EncryptedMaterial = TripleDESEncryptor.TransformFinalBlock(PlainText, 0, PlainText.Length)

        EncryptEnhancedMD53DES = Convert.ToBase64String(EncryptedMaterial)

        ' Clean up.
        TripleDES.Clear()
    End Function

    Public Function DecryptEnhancedMD53DES(ByVal encryptedString As String) As String
        Dim CspParams As New CspParameters(1, MS_ENHANCED_PROVIDER)
        Dim DeriveBytes As New PasswordDeriveBytes(KEY_STRING, Nothing, "MD5", 1, CspParams)
        Dim KeyMaterial As Byte()
        Dim DecryptedMaterial As Byte()
        Dim PlainText As Byte()

        Dim IV As Byte() = New Byte(7) {}
        KeyMaterial = DeriveBytes.CryptDeriveKey("TripleDES", "MD5", 0, IV)

        Dim TripleDES As New TripleDESCryptoServiceProvider
        TripleDES.Key = KeyMaterial
        TripleDES.IV = IV

        ' Indicate that we want to use Cipher Block Chaining (CBC) mode.
        TripleDES.Mode = CipherMode.CBC

        Dim TripleDESDecryptor As ICryptoTransform = TripleDES.CreateDecryptor
        ' MFLMServer.ReadMessage counts on the exception thrown for a truncated or partial Base64
        ' string, which tells it that more bytes must still be read.
        PlainText = Convert.FromBase64String(encryptedString)

        ' Decrypt the data.
        DecryptedMaterial = TripleDESDecryptor.TransformFinalBlock(PlainText, 0, PlainText.Length)
        DecryptEnhancedMD53DES = System.Text.Encoding.UTF8.GetString(DecryptedMaterial)

        ' Clean up.
        TripleDES.Clear()
    End Function
End Class
