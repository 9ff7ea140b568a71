' Manager reference in procedure JSON, holding a display title and the contact's Guid.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    Public Class ManProcManager
        <Newtonsoft.Json.JsonProperty("title")> _
        Public Title As String
        <Newtonsoft.Json.JsonProperty("contactId")> _
        Public ContactId As Guid
    End Class
End Namespace
