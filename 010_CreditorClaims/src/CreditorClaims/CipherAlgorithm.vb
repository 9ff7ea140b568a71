Namespace CreditorClaims
''' <summary>The symmetric ciphers the encryptors and the transform factories build.</summary>
Public Enum CipherAlgorithm
    Des
    TripleDes
    Rc2
    Rijndael
End Enum
End Namespace
