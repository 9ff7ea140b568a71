' Procedure type as sent in procedure JSON, with a title, a short title, two flags and a type
' Guid.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    Public Class ManProcProcedureType
        <Newtonsoft.Json.JsonProperty("title")> _
        Public Title As String
        <Newtonsoft.Json.JsonProperty("shortTitle")> _
        Public ShortTitle As String
        ''' <summary>
        ''' IsClosed and IsCustom are strings, so JSON carries them as text rather than booleans.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("isClosed")> _
        Public IsClosed As String
        <Newtonsoft.Json.JsonProperty("isCustom")> _
        Public IsCustom As String
        <Newtonsoft.Json.JsonProperty("typeId")> _
        Public TypeId As Guid
    End Class
End Namespace
