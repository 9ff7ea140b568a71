' Asks the data service for the living wage of a region. The service can't be had here: the
' request fails as an unreachable server does (gartaro.datamart.Client), and the callers log it.
Namespace GALRIRIX.GARTARO.CaseBook.LivingWage
''' <summary>The living wage sums of a region as the data service answers them (numbers with a dot).</summary>
Public Class LivingWageResponse
    Public Property employable_sum As String
    Public Property pensioner_sum As String
    Public Property infant_sum As String
End Class

''' <summary>
''' The living wage lookup for the manager's licence. It asks only while support or the trial
''' runs (allowedByDates); otherwise it answers Nothing.
''' </summary>
Public Class LivingWageInfo
    Private ReadOnly _managerId As Guid
    Private ReadOnly _license As String
    Private ReadOnly _contractNumber As String
    Private ReadOnly _productEdition As String
    Private ReadOnly _allowedByDates As Boolean

    Public Sub New(managerId As Guid, license As String, contractNumber As String, productEdition As String, allowedByDates As Boolean)
        _managerId = managerId
        _license = license
        _contractNumber = contractNumber
        _productEdition = productEdition
        _allowedByDates = allowedByDates
    End Sub

    Public Function GetLivingWageInfo(region As String, managerId As Guid) As LivingWageResponse
        If Not _allowedByDates Then Return Nothing
        Dim client As New Global.gartaro.datamart.Client(Global.GALRIRIX.GARTARO.Common.Settings.Instance.DataMartLink)
        Dim answer = client.Request(String.Format("living_wage?region={0}&{1}", Uri.EscapeDataString(If(region, "")),
                                                  Global.gartaro.datamart.Client.PrepareUrlArgument_auth(_license, _contractNumber, Nothing, Nothing)))
        Return Newtonsoft.Json.JsonConvert.DeserializeObject(Of LivingWageResponse)(answer)
    End Function
End Class
End Namespace
