Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
Partial Public Class CreditorRegistryPanel

    ''' <summary>
    ''' One line per creditor in each queue and part: the lines of a creditor that stand in the same
    ''' queue and part (one per construction object, for instance) are joined into the first of them,
    ''' with their sums added and the percents counted again.
    ''' </summary>
    Private Sub GroupBySums(ByVal table As CreditorRegistryDS.CreditorRegistryDataTable)
        Dim groups = table.Where(Function(row) Not row.Iscontact_idNull()).GroupBy(Function(row) Tuple.Create(row.contact_id, row.queue, row.part)).Where(Function(g) g.Count() > 1).ToList()
        For Each group In groups
            Dim first = group.First()
            For Each other In group.Skip(1)
                first._claim_sum += If(other.Is_claim_sumNull(), 0D, other._claim_sum)
                first._paid_sum += other._paid_sum
                table.Rows.Remove(other)
            Next
            first._sum_rest = first._claim_sum - first._paid_sum
            first._paid_percent = If(first._claim_sum = 0, 0D, Decimal.Round(first._paid_sum * 100 / first._claim_sum, 2))
            first._rest_percent = If(first._claim_sum = 0, 0D, 100 - first._paid_percent)
        Next
    End Sub

End Class
End Namespace
