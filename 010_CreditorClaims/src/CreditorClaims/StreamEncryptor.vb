' Decrypts a byte array: Encrypt writes the data through a CBC decrypting transform from
' CipherDecryptorFactory into a MemoryStream and returns the result. IV must be set before
' Encrypt, and the key is supplied on each call.
Namespace CreditorClaims
Class StreamEncryptor
    Private _decryptorFactory As CipherDecryptorFactory

    Private _iv As Byte()
    Public WriteOnly Property IV() As Byte()
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    Public Sub New(ByVal algorithm As CipherAlgorithm)
        Me._decryptorFactory = New CipherDecryptorFactory(algorithm)
    End Sub

    Public Function Encrypt(ByVal data As Byte(), ByVal keyBytes As Byte()) As Byte()
        Dim memoryStream As New System.IO.MemoryStream()
        ' The IV is handed to the factory before the transform is created, because
        ' CreateDecryptor2 reads it from there.
        Me._decryptorFactory.IV = Me._iv
        Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, Me._decryptorFactory.CreateDecryptor2(keyBytes), System.Security.Cryptography.CryptoStreamMode.Write)
        Try
            cryptoStream.Write(data, 0, data.Length)
        Catch exception As System.Exception
            Throw New System.Exception("Error while writing encrypted data to the stream: \n" & exception.Message)
        End Try
        ' FlushFinalBlock processes the last block and strips the padding. A wrong key, wrong IV
        ' or bad padding surfaces as an exception here.
        cryptoStream.FlushFinalBlock()
        cryptoStream.Close()
        Return memoryStream.ToArray()
    End Function
End Class
End Namespace
