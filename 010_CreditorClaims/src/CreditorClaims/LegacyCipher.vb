' Wraps Windows data protection (ProtectedData) to encrypt and decrypt byte arrays under a scope
' fixed at construction. Decrypting needs the same scope and entropy that encrypting used.
Imports System.Security.Cryptography

Namespace CreditorClaims
''' <summary>The system's data protection (DPAPI), for the user's or the machine's store.</summary>
Friend Class LegacyCipher
    Friend Enum Store
        USE_USER_STORE
        USE_MACHINE_STORE
    End Enum

    Private ReadOnly _scope As DataProtectionScope

    Friend Sub New(ByVal keyStore As Store)
        ' Any value other than USE_MACHINE_STORE falls back to the current user's scope.
        _scope = If(keyStore = Store.USE_MACHINE_STORE, DataProtectionScope.LocalMachine, DataProtectionScope.CurrentUser)
    End Sub

    Friend Function Encrypt(ByVal data As Byte(), ByVal entropy As Byte()) As Byte()
        Return ProtectedData.Protect(data, entropy, _scope)
    End Function

    Friend Function Decrypt(ByVal data As Byte(), ByVal entropy As Byte()) As Byte()
        Return ProtectedData.Unprotect(data, entropy, _scope)
    End Function
End Class
End Namespace
