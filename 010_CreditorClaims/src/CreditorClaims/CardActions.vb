' Names the command strings for card actions as shared constants, so every caller that sends or
' matches a command uses the same spelling; the class is sealed and holds no state.
Namespace CreditorClaims
Public NotInheritable Class CardActions

#Region "Constants"
    Public Const NewCardCommand As String = "NewCard"
    Public Const CardPropertiesCommand As String = "CardProperties"
    Public Const DeleteCardCommand As String = "DeleteCard"
    Public Const BlockCardCommand As String = "BlockCard"
    Public Const DeleteCardsCommand As String = "DeleteCards"
    Public Const BlockCardsCommand As String = "BlockCards"
    Public Const PrintTransferCertificateCommand As String = "PrintTransferCertificate"
    Public Const ResizeCommand As String = "Resize"

#End Region
End Class
End Namespace
