' JSON envelope for recipient content. Both lists start empty, so an absent key leaves an empty
' list rather than Nothing. debtorInfo stays an untyped object.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.RecipientsSerialization
    Public Class RecipientsContentModel
        <JsonProperty("allTypesResponse")>
        Public Property AllTypesResponse As List(Of DefaultRecipientsModel) = New List(Of DefaultRecipientsModel)
        <JsonProperty("debtorInfo")>
        Public Property DebtorInfo As Object = New Object
        <JsonProperty("allCreditorResponse")>
        Public Property AllCreditorResponse As List(Of DefaultRecipientsModel) = New List(Of DefaultRecipientsModel)
        <JsonProperty("procType")>
        Public Property ProcType As String
    End Class

End Namespace
