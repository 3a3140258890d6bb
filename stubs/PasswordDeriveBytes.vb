' Stand-in for the Windows CryptoAPI key derivation that CEncrypt calls
' (PasswordDeriveBytes with CspParameters, and its CryptDeriveKey), which Mono and .NET on
' Linux do not have. The library compiles it only where the OS is not Windows; there it takes
' precedence over System.Security.Cryptography's class. It derives the key as Microsoft
' documents CryptDeriveKey: the hash of the password, stretched through the 0x36 and 0x5C
' buffers where the hash is shorter than the key.
Imports System.Security.Cryptography
Imports System.Text

Friend Class PasswordDeriveBytes
    Private ReadOnly m_strPassword As String

    ' The salt, hash name, iteration count and provider play no part in CryptDeriveKey.
    Public Sub New(ByVal strPassword As String, ByVal rgbSalt As Byte(), ByVal strHashName As String, _
                   ByVal iterations As Integer, ByVal cspParams As CspParameters)
        m_strPassword = strPassword
    End Sub

    Public Function CryptDeriveKey(ByVal algname As String, ByVal alghashname As String, _
                                   ByVal keySize As Integer, ByVal rgbIV As Byte()) As Byte()
        Dim iKeyLength As Integer = keySize \ 8
        If keySize = 0 Then
            iKeyLength = If(algname = "RC2", 16, 24)
        End If

        Dim oHash As HashAlgorithm = HashAlgorithm.Create(alghashname)
        Dim abHash As Byte() = oHash.ComputeHash(Encoding.UTF8.GetBytes(m_strPassword))
        Dim abKey As Byte() = abHash

        If abHash.Length < iKeyLength Then
            Dim abInner As Byte() = Enumerable.Repeat(CByte(&H36), 64).ToArray()
            Dim abOuter As Byte() = Enumerable.Repeat(CByte(&H5C), 64).ToArray()
            For i As Integer = 0 To abHash.Length - 1
                abInner(i) = abInner(i) Xor abHash(i)
                abOuter(i) = abOuter(i) Xor abHash(i)
            Next
            abKey = oHash.ComputeHash(abInner).Concat(oHash.ComputeHash(abOuter)).ToArray()
        End If

        Return abKey.Take(iKeyLength).ToArray()
    End Function
End Class
