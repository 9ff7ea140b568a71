Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Namespace GARTARO.Common.CS.DSign
    ''' <summary>
    ''' Electronic signatures with a certificate of the user's store.
    ''' </summary>
    Public NotInheritable Class SignOperations
        ''' <summary>
        ''' The detached PKCS#7 (CMS) signature of data, made with the certificate's private key.
        ''' </summary>
        Public Shared Function Sign(ByVal certificate As X509Certificate2, ByVal data As Byte()) As Byte()
            Dim signedCms As New SignedCms(New ContentInfo(data), True)
            signedCms.ComputeSignature(New CmsSigner(certificate))
            Return signedCms.Encode()
        End Function
    End Class
End Namespace
