' Newtonsoft.Json data model holding an array of recipients and a DebtorRelation value under fixed
' JSON keys.
Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.PacketRequestModels
Public Class PacketRequestMailOutModel
    ''' <summary>
    ''' JsonProperty fixes the serialized key, so renaming a field leaves the JSON unchanged.
    ''' </summary>
    <JsonProperty("recipients")>
    Public Recipients() As GALRIRIX.GARTARO.RecipientsSerialization.RecipientsModel
    <JsonProperty("measureReportType")>
    Public MeasureReportType As Hashing.RequestDescriptionBuilder.DebtorRelation
End Class
End Namespace
