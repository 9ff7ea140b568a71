Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>
''' A request to a regulatory body or a bank together with the answer to it, for the financial analysis
''' page of a citizen debtor (MailInBO.GetWithReplyWithRequestType). RequestType is the request's
''' MailOut.type_request (the keys of 010's LetterCatalog), UnknownType when it has none and
''' SpouseRequestType for a request about the debtor's spouse.
''' </summary>
Public Class RequestItemModel
    Public Const UnknownType As Integer = -1
    Public Const SpouseRequestType As Integer = -2

    Public Property RequestType As Integer
    Public Property Title As String
    Public Property Sender As String
    Public Property SendDate As String
    Public Property ReceiptDate As String
    Public Property Notes As String
End Class
End Namespace
