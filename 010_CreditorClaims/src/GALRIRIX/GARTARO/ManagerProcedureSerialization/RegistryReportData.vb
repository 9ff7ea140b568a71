' Report figures exchanged with the registry report page; RegistryReportForm.GetContent fills them
' and Json.NET writes them with these camelCase keys. Counts and sums are strings, so values
' arrive already formatted.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    Public Class RegistryReportData

        <Newtonsoft.Json.JsonProperty("procedureType")> _
        Public ProcedureType As String

        <Newtonsoft.Json.JsonProperty("notificationCreditorsText")> _
        Public NotificationCreditorsText As String

        <Newtonsoft.Json.JsonProperty("totalReviewedClaim")> _
        Public TotalReviewedClaim As String

        <Newtonsoft.Json.JsonProperty("declaredAndReviewed")> _
        Public DeclaredAndReviewed As String

        <Newtonsoft.Json.JsonProperty("decisionsWereMadeToInclude")> _
        Public DecisionsWereMadeToInclude As String

        <Newtonsoft.Json.JsonProperty("decisionToRefuse")> _
        Public DecisionToRefuse As String

        <Newtonsoft.Json.JsonProperty("countCreditorsInclude")> _
        Public CountCreditorsInclude As String


        ''' <summary>
        ''' GetContent sets this only for the РД, Н and ВУ procedure types; for any other type it
        ''' keeps the saved value, or Nothing if there is none.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("totalSum")> _
        Public TotalSum As String

    End Class

End Namespace
