' Json.NET data shape for the team tab, holding the enterprise flag, the procedure type and a list
' of team entries that starts empty rather than null.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    Public Class ManProcTeamTab

        <Newtonsoft.Json.JsonProperty("isEnterprise")> _
        Public IsEnterprise As Boolean

        <Newtonsoft.Json.JsonProperty("procedureType")> _
        Public ProcedureType As New ManProcProcedureType

        <Newtonsoft.Json.JsonProperty("team")> _
        Public Team As New List(Of ManProcTeamItem)

    End Class
End Namespace
