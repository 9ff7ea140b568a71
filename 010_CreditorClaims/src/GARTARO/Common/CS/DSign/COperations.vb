Namespace GARTARO.Common.CS.DSign
    ''' <summary>
    ''' Reads the parts of a certificate's distinguished name.
    ''' </summary>
    Public NotInheritable Class COperations
        ''' <summary>
        ''' The value that follows prefix (e.g. "CN=") in a name such as "CN=Иванов, O=..., C=RU", without quotes;
        ''' an empty string when the name has no such part.
        ''' </summary>
        Public Shared Function CertificateInfoByPrefix(ByVal distinguishedName As String, ByVal prefix As String) As String
            For Each part As String In distinguishedName.Split(","c)
                Dim trimmed = part.Trim()
                If trimmed.StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
                    Return trimmed.Substring(prefix.Length).Trim(""""c)
                End If
            Next
            Return String.Empty
        End Function
    End Class
End Namespace
