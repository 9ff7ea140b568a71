Namespace GARTARO.Data.CS.Managers.Insurance.Models
''' <summary>
''' One liability insurance contract of the manager, as the list in the manager's insurance_json
''' holds it. The dates are written dd.MM.yyyy; an empty end means no end.
''' </summary>
Public Class ManagerInsurance
    <Newtonsoft.Json.JsonProperty("name")>
    Public Property Name As String = String.Empty

    <Newtonsoft.Json.JsonProperty("number")>
    Public Property Number As String = String.Empty

    <Newtonsoft.Json.JsonProperty("dateStart")>
    Public Property DateStart As String = String.Empty

    <Newtonsoft.Json.JsonProperty("dateEnd")>
    Public Property DateEnd As String = String.Empty

    ''' <summary>The contract is in force on the day: begun (or no start) and not ended (or no end).</summary>
    Public Function IsValidOn(day As Date) As Boolean
        Dim start, [end] As Date
        If Date.TryParseExact(DateStart, "dd.MM.yyyy", Nothing, Globalization.DateTimeStyles.None, start) AndAlso start > day Then Return False
        Return Not Date.TryParseExact(DateEnd, "dd.MM.yyyy", Nothing, Globalization.DateTimeStyles.None, [end]) OrElse [end] >= day
    End Function
End Class
End Namespace
