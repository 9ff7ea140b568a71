' Names commands checked by AuctionController's command handling.
Namespace CreditorClaims

    Public NotInheritable Class CommandNames

        Public Const FillFromOldName As String = "FillFromOld"

    End Class
End Namespace
