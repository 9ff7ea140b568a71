' JSON shapes for recipients, mapped to the listed keys by JsonProperty. DefaultRecipientsModel
' adds a recipient type and value to the title, address and contact id that RecipientContactModel
' holds alone. Every value is carried as a string.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.RecipientsSerialization
    Public Class DefaultRecipientsModel
        <JsonProperty("title")>
        Public Property Title As String
        <JsonProperty("address")>
        Public Property Address As String
        <JsonProperty("recipientType")>
        Public Property RecipientType As String
        <JsonProperty("value")>
        Public Property Value As String
        <JsonProperty("contact_id")>
        Public Property ContactId As String
    End Class

    Public Class RecipientContactModel
        <JsonProperty("title")>
        Public Property Title As String
        <JsonProperty("address")>
        Public Property Address As String
        <JsonProperty("contact_id")>
        Public Property ContactId As String
    End Class
End Namespace
