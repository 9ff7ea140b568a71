' Builds CBC-mode encrypting transforms for one algorithm and records the key and IV actually
' used, so a caller can read them back after encryption. When no key is passed or no IV has been
' set, the provider's own generated value is used and stored; otherwise the supplied value is
' applied to the provider. IV is read-write so DataEncryptor can set it before CreateEncryptor and
' read it afterwards, while Key is filled in only by CreateEncryptor.
Namespace CreditorClaims
Class CipherTransformFactory
    Private _algorithm As CipherAlgorithm

    Private _iv As Byte()
    Public Property IV() As Byte()
        Get
            Return Me._iv
        End Get
        Set(value As Byte())
            Me._iv = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until CreateEncryptor runs; each call overwrites it with the key of that
    ''' call's provider.
    ''' </summary>
    Private _key As Byte()
    Public ReadOnly Property Key() As Byte()
        Get
            Return Me._key
        End Get
    End Property

    Public Sub New(ByVal algorithm As CipherAlgorithm)
        Me._algorithm = algorithm
    End Sub

    ''' <summary>
    ''' All four branches follow the same steps: create the provider, set CBC, resolve the key,
    ''' resolve the IV, then create the encryptor from the provider's current Key and IV. Key and IV
    ''' are resolved independently: a supplied key with no IV set yields that key plus a generated
    ''' IV. That IV is stored in _iv, so a later call on the same instance reuses it unless IV is
    ''' reset.
    ''' </summary>
    Public Function CreateEncryptor(ByVal keyBytes As Byte()) As System.Security.Cryptography.ICryptoTransform
        Dim encryptor As System.Security.Cryptography.ICryptoTransform
        Dim algorithm As CipherAlgorithm = Me._algorithm
        Select Case algorithm
            Case CipherAlgorithm.Des
                Dim desAlgorithm As System.Security.Cryptography.DES = New System.Security.Cryptography.DESCryptoServiceProvider()
                desAlgorithm.Mode = System.Security.Cryptography.CipherMode.CBC
                If (keyBytes Is Nothing) Then
                    Me._key = desAlgorithm.Key
                Else
                    ' _key is read back from the provider after assignment, so it holds the key
                    ' the encryptor below is built with.
                    desAlgorithm.Key = keyBytes
                    Me._key = desAlgorithm.Key
                End If

                ' The generated IV is kept here so the caller can read it through IV and decrypt
                ' later with the same value.
                If (Me._iv Is Nothing) Then
                    Me._iv = desAlgorithm.IV
                Else
                    desAlgorithm.IV = Me._iv
                End If

                encryptor = desAlgorithm.CreateEncryptor()
            Case CipherAlgorithm.TripleDes
                Dim tripleDesAlgorithm As System.Security.Cryptography.TripleDES = New System.Security.Cryptography.TripleDESCryptoServiceProvider()
                tripleDesAlgorithm.Mode = System.Security.Cryptography.CipherMode.CBC
                If (keyBytes Is Nothing) Then
                    Me._key = tripleDesAlgorithm.Key
                Else
                    tripleDesAlgorithm.Key = keyBytes
                    Me._key = tripleDesAlgorithm.Key
                End If

                If (Me._iv Is Nothing) Then
                    Me._iv = tripleDesAlgorithm.IV
                Else
                    tripleDesAlgorithm.IV = Me._iv
                End If

                encryptor = tripleDesAlgorithm.CreateEncryptor()
            Case CipherAlgorithm.Rc2
                Dim rc2Algorithm As System.Security.Cryptography.RC2 = New System.Security.Cryptography.RC2CryptoServiceProvider()
                rc2Algorithm.Mode = System.Security.Cryptography.CipherMode.CBC
                If (keyBytes Is Nothing) Then
                    Me._key = rc2Algorithm.Key
                Else
                    rc2Algorithm.Key = keyBytes
                    Me._key = rc2Algorithm.Key
                End If

                If (Me._iv Is Nothing) Then
                    Me._iv = rc2Algorithm.IV
                Else
                    rc2Algorithm.IV = Me._iv
                End If

                encryptor = rc2Algorithm.CreateEncryptor()
            Case CipherAlgorithm.Rijndael
                Dim rijndaelAlgorithm As System.Security.Cryptography.Rijndael = New System.Security.Cryptography.RijndaelManaged()
                rijndaelAlgorithm.Mode = System.Security.Cryptography.CipherMode.CBC
                If (keyBytes Is Nothing) Then
                    Me._key = rijndaelAlgorithm.Key
                Else
                    rijndaelAlgorithm.Key = keyBytes
                    Me._key = rijndaelAlgorithm.Key
                End If

                If (Me._iv Is Nothing) Then
                    Me._iv = rijndaelAlgorithm.IV
                Else
                    rijndaelAlgorithm.IV = Me._iv
                End If

                encryptor = rijndaelAlgorithm.CreateEncryptor()
            ' Any algorithm value without a branch throws, naming the enum's integer value.
            Case Else
                Throw New System.Security.Cryptography.CryptographicException("Algorithm ID '" & CStr(CInt(Me._algorithm)) & "' not supported.")
        End Select
        Return encryptor
    End Function
End Class
End Namespace
