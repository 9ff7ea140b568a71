Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>Totals over the repayments (CreditorClaimHistory) of a claim's data set; deleted rows are left out.</summary>
Public NotInheritable Class CreditorClaimHistoryUtils

    Private Sub New()
    End Sub

    Private Shared Function Payments(ByVal registry As CreditorRegistryDS) As IEnumerable(Of CreditorRegistryDS.CreditorClaimHistoryRow)
        Return registry.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted)
    End Function

    ''' <summary>The sum of all repayments.</summary>
    Public Shared Function GetSumPaid(ByVal registry As CreditorRegistryDS) As Decimal
        Return Payments(registry).Where(Function(row) Not row.Issum_paidNull()).Sum(Function(row) row.sum_paid)
    End Function

    ''' <summary>The date of the earliest repayment; Nothing without one.</summary>
    Public Shared Function GetMinDatePaid(ByVal registry As CreditorRegistryDS) As Date?
        Dim dates = Payments(registry).Where(Function(row) Not row.Isdate_paidNull()).Select(Function(row) row.date_paid).ToList()
        If dates.Count = 0 Then Return Nothing
        Return dates.Min()
    End Function

End Class
End Namespace
