' JSON shape for one recipient of a generated mailing. It pairs contact id, title and address with
' full and short sender names, an outgoing mail number and the document title. RequestTitle
' travels under the key docTitle.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.RecipientsSerialization
    Public Class RecipientsModel
        <JsonProperty("contact_id")>
        Public Property Contact_id As String
        <JsonProperty("title")>
        Public Property Title As String
        <JsonProperty("address")>
        Public Property Address As String
        <JsonProperty("senderName")>
        Public Property SenderName As String
        <JsonProperty("shortSenderName")>
        Public Property ShortSenderName As String
        <JsonProperty("mailOutNumber")>
        Public Property MailOutNumber As String
        <JsonProperty("docTitle")>
        Public Property RequestTitle As String

    End Class

End Namespace
