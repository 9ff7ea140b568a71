Namespace GALRIRIX.GARTARO.Domain.Debtor
''' <summary>A spouse in DebtorPhysicalModel; equal to another with the same data.</summary>
Public Class DebtorSpouse
    Inherits Spouse

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return DebtorPhysicalModel.SameJson(Me, obj)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Newtonsoft.Json.JsonConvert.SerializeObject(Me).GetHashCode()
    End Function
End Class
End Namespace
