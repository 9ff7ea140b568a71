' Json.NET data shape for the general tab of a procedure, covering the debtor, manager, procedure
' type, court case details, parties, founding documents and key dates. Every nested object is
' created together with the instance, so a fresh tab serializes as full empty objects. Dates and
' times are plain strings with no enforced format.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    ''' <summary>
    ''' Главная вкладка
    ''' </summary>
    Public Class ManProcGeneralTab

        <Newtonsoft.Json.JsonProperty("isEnterprise")> _
        Public IsEnterprise As Boolean

        <Newtonsoft.Json.JsonProperty("isDebug")> _
        Public IsDebug As Boolean
        <Newtonsoft.Json.JsonProperty("debtor")> _
        Public Debtor As New ManProcDebtor
        <Newtonsoft.Json.JsonProperty("manager")> _
        Public Manager As New ManProcManager
        <Newtonsoft.Json.JsonProperty("procedureType")> _
        Public ProcedureType As New ManProcProcedureType
        <Newtonsoft.Json.JsonProperty("courtCaseNumber")> _
        Public CourtCaseNumber As String
        <Newtonsoft.Json.JsonProperty("declarant")> _
        Public Declarant As New ManProcContact
        <Newtonsoft.Json.JsonProperty("declarationDate")> _
        Public DeclarationDate As String
        <Newtonsoft.Json.JsonProperty("court")> _
        Public Court As New ManProcContact
        <Newtonsoft.Json.JsonProperty("judge")> _
        Public Judge As New ManProcContact
        <Newtonsoft.Json.JsonProperty("beginFoundation")> _
        Public BeginFoundation As New ManProcBeginFoundationDoc
        ''' <summary>
        ''' The JSON key is assignFoundation although the member is named ManagerAssingFoundation;
        ''' use the key when matching page data.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("assignFoundation")> _
        Public ManagerAssingFoundation As New ManProcAssingFoundationDoc
        <Newtonsoft.Json.JsonProperty("courtMeetingDate")> _
        Public CourtMeetingDate As String
        <Newtonsoft.Json.JsonProperty("courtMeetingTime")> _
        Public CourtMeetingTime As String
        <Newtonsoft.Json.JsonProperty("finishDate")> _
        Public FinishDate As String
        <Newtonsoft.Json.JsonProperty("continueDate")> _
        Public ContinueDate As String
        ''' <summary>
        ''' A Boolean, so it serializes as true or false and defaults to False.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("planApproved")> _
        Public PlanApproved As Boolean
    End Class

End Namespace
