' Json.NET data shape for the additional tab of a procedure, with each member mapped to a
' camelCase JSON key by its JsonProperty attribute. Nested objects are created together with the
' instance, so a new tab serializes them as objects rather than null. Dates and fee values are
' kept as plain strings, so no format is checked here.
Namespace GALRIRIX.GARTARO.ManagerProcedureSerialization
    Public Class ManProcAdditionalTab

        <Newtonsoft.Json.JsonProperty("isEnterprise")> _
        Public IsEnterprise As Boolean

        <Newtonsoft.Json.JsonProperty("isDebug")> _
        Public IsDebug As Boolean

        ''' <summary>
        ''' A public field rather than a property; Json.NET serializes both the same way here.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("procedureType")> _
        Public ProcedureType As New ManProcProcedureType

        <Newtonsoft.Json.JsonProperty("creditorRegistryCloseDate")> _
        Public Property CreditorRegistryCloseDate As String

        <Newtonsoft.Json.JsonProperty("creditorRegistryHolder")> _
        Public Property CreditorRegistryHolder As New ManProcContact

        <Newtonsoft.Json.JsonProperty("rosReestr")> _
        Public Property Rosreestr As New ManProcContact

        ''' <summary>
        ''' The member names differ from the JSON keys: InventoryInfo maps to
        ''' inventoryDebtorsProperty and EstimateInfo to appraisalDebtorsProperty.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("inventoryDebtorsProperty")> _
        Public Property InventoryInfo As String

        <Newtonsoft.Json.JsonProperty("appraisalDebtorsProperty")> _
        Public Property EstimateInfo As String

        <Newtonsoft.Json.JsonProperty("managerFee")> _
        Public Property ManagerFee As String

        <Newtonsoft.Json.JsonProperty("managerFeeDate")> _
        Public Property ManagerFeeDate As String

        ''' <summary>
        ''' Маска входящей почты в АУ
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("maskMailIn")> _
        Public Property MaskMailIn As String

        ''' <summary>
        ''' Маска исходящей почты из АУ
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("maskMailOut")> _
        Public Property MaskMailOut As String

        ''' <summary>
        ''' Наименование страховой компании
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("insuranceCompanyAdditional")> _
        Public Property InsuranceCompanyAdditional As String

        ''' <summary>
        ''' Дата и номер страного договора
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("insuranceDateNumberAdditional")> _
        Public Property InsuranceDateNumberAdditional As String

        ''' <summary>
        ''' Дата публикации в газете
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("newsPaperPublishDate")> _
        Public Property NewsPaperPublishDate As String

        ''' <summary>
        ''' A Boolean, so a missing key leaves it False on deserialization.
        ''' </summary>
        <Newtonsoft.Json.JsonProperty("showPrepareDataForPreviewButton")> _
        Public Property ShowPrepareDataForPreviewButton As Boolean

    End Class
End Namespace
