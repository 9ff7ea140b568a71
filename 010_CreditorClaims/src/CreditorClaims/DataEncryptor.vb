' Encrypts a byte array in one pass by writing it through a CryptoStream into a MemoryStream, with
' CipherTransformFactory creating the transform. Afterwards it copies back the key and IV the
' factory used. Key and IV then hold what is needed to decrypt the result, including any values
' the factory generated.
Namespace CreditorClaims
Class DataEncryptor
    Private _transformFactory As CipherTransformFactory

    Private _iv As Byte()
    Public Property IV() As Byte()
        Get
            Return Me._iv
        End Get
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    Private _key As Byte()
    Public ReadOnly Property Key() As Byte()
        Get
            Return Me._key
        End Get
    End Property

    Public Sub New(ByVal algorithm As CipherAlgorithm)
        Me._transformFactory = New CipherTransformFactory(algorithm)
    End Sub

    Public Function Encrypt(ByVal data As Byte(), ByVal keyBytes As Byte()) As Byte()
        Dim memoryStream As New System.IO.MemoryStream()
        ' The IV is pushed into the factory before the transform is created, so an IV of Nothing
        ' here lets the factory generate one.
        Me._transformFactory.IV = Me._iv
        Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memoryStream, Me._transformFactory.CreateEncryptor(keyBytes), System.Security.Cryptography.CryptoStreamMode.Write)
        Try
            cryptoStream.Write(data, 0, data.Length)
        Catch exception As System.Exception
            Throw New System.Exception("Error while writing encrypted data to the stream: " & vbLf & exception.Message)
        End Try
        Me._key = Me._transformFactory.Key
        Me._iv = Me._transformFactory.IV
        ' FlushFinalBlock writes the last padded block. Without it, the output would be missing
        ' its final block.
        cryptoStream.FlushFinalBlock()
        cryptoStream.Close()
        Return memoryStream.ToArray()
    End Function
End Class
End Namespace
