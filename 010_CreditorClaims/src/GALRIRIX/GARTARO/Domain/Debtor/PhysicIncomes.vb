Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.Debtor
''' <summary>
''' An income of the debtor: who paid it, the total and the monthly average, the months and year it
''' covers, and where the figures come from. Equal to another with the same data.
''' </summary>
Public Class PhysicIncomes
    Public Property JobOwner As String
    Public Property IncomeAll As Double
    Public Property AverageIncome As String
    Public Property StartMonth As Integer
    Public Property EndMonth As Integer
    Public Property Year As Integer
    Public Property InfoSource As String
    Public Property IncomeSource As String

    <JsonExtensionData, System.Web.Script.Serialization.ScriptIgnore>
    Public Property OtherValues As New Dictionary(Of String, Linq.JToken)

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return DebtorPhysicalModel.SameJson(Me, obj)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return JsonConvert.SerializeObject(Me).GetHashCode()
    End Function
End Class
End Namespace
