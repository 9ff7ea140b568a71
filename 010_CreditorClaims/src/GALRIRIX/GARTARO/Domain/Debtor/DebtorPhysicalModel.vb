Imports Newtonsoft.Json

Namespace GALRIRIX.GARTARO.Domain.Debtor
''' <summary>
''' The personal data of a debtor who is a citizen, as the debtor page keeps it in Deptor.json:
''' spouses, dependents and incomes (the page's other values are kept as they come).
''' </summary>
Public Class DebtorPhysicalModel
    Public Property spouses As New List(Of DebtorSpouse)
    Public Property dependents As New List(Of DebtorDependent)
    Public Property incomes As New List(Of PhysicIncomes)

    <JsonExtensionData>
    Public Property OtherValues As New Dictionary(Of String, Linq.JToken)

    ''' <summary>Empties the lists and drops the other values.</summary>
    Public Sub GetEmptyDebtorPhysicalModel()
        spouses = New List(Of DebtorSpouse)
        dependents = New List(Of DebtorDependent)
        incomes = New List(Of PhysicIncomes)
        OtherValues.Clear()
    End Sub

    ''' <summary>True when both records give the same JSON (the entries of the model compare so).</summary>
    Friend Shared Function SameJson(ByVal record As Object, ByVal other As Object) As Boolean
        Return other IsNot Nothing AndAlso record.GetType() Is other.GetType() AndAlso JsonConvert.SerializeObject(record) = JsonConvert.SerializeObject(other)
    End Function
End Class
End Namespace
