Namespace Cases
    ''' <summary>A claim's number and its line in the registry, which the claims of one group of co-owners share.</summary>
    Public Class ClaimNumbers
        Public Number As Long
        Public NumberLine As Long
    End Class
End Namespace
