Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.Debtor
''' <summary>
''' A dependent in DebtorPhysicalModel: name, birth date and living-wage type ("полный" or another);
''' the page's other values are kept as they come. Equal to another with the same data.
''' </summary>
Public Class DebtorDependent
    Public Property lastName As String
    Public Property firstName As String
    Public Property middleName As String
    Public Property birthDate As String
    Public Property livingWageType As String

    <JsonExtensionData>
    Public Property OtherValues As New Dictionary(Of String, Linq.JToken)

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return DebtorPhysicalModel.SameJson(Me, obj)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return JsonConvert.SerializeObject(Me).GetHashCode()
    End Function
End Class
End Namespace
