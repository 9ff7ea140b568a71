' Builds a CBC-mode decrypting transform for the algorithm chosen at construction, using a key
' passed per call and an IV stored beforehand through the write-only IV property. Callers must
' assign IV before calling CreateDecryptor2, because every branch hands the stored IV to the
' provider. StreamEncryptor uses it in exactly that order.
Namespace CreditorClaims
Class CipherDecryptorFactory
    Private _algorithm As CipherAlgorithm

    Private _iv As Byte()
    Public WriteOnly Property IV() As Byte()
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    Public Sub New(ByVal algorithm As CipherAlgorithm)
        Me._algorithm = algorithm
    End Sub

    ''' <summary>
    ''' Each call creates a new provider instance and passes the key bytes straight through, so the
    ''' key and IV lengths must be ones the chosen provider accepts, or the provider throws.
    ''' Algorithm values outside the four cases raise a CryptographicException naming the value's
    ''' integer form.
    ''' </summary>
    Public Function CreateDecryptor2(ByVal keyBytes As Byte()) As System.Security.Cryptography.ICryptoTransform
        Dim decryptor As System.Security.Cryptography.ICryptoTransform
        Select Case Me._algorithm
            Case CipherAlgorithm.Des
                decryptor = (New System.Security.Cryptography.DESCryptoServiceProvider() With {
                    .Mode = System.Security.Cryptography.CipherMode.CBC,
                    .Key = keyBytes,
                    .IV = Me._iv
                }).CreateDecryptor()
            Case CipherAlgorithm.TripleDes
                decryptor = (New System.Security.Cryptography.TripleDESCryptoServiceProvider() With {.Mode = System.Security.Cryptography.CipherMode.CBC}).CreateDecryptor(keyBytes, Me._iv)
            Case CipherAlgorithm.Rc2
                decryptor = (New System.Security.Cryptography.RC2CryptoServiceProvider() With {.Mode = System.Security.Cryptography.CipherMode.CBC}).CreateDecryptor(keyBytes, Me._iv)
            Case CipherAlgorithm.Rijndael
                decryptor = (New System.Security.Cryptography.RijndaelManaged() With {.Mode = System.Security.Cryptography.CipherMode.CBC}).CreateDecryptor(keyBytes, Me._iv)
            Case Else
                Throw New System.Security.Cryptography.CryptographicException("Algorithm ID '" & CStr(CInt(Me._algorithm)) & "' not supported.")
        End Select
        Return decryptor
    End Function
End Class
End Namespace
