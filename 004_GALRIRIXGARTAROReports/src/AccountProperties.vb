Imports GALRIRIX.GARTARO.Data

''' <summary>
''' The transaction row a report line is written for; Equal finds the other half of a merged
''' transfer (the row sharing its merge_id).
''' </summary>
Public Class AccountAllProperty
    Public аccountingAll As InternalDS.AccountingAllRow

    Public Function equal(ByVal data As InternalDS.AccountingAllRow) As Boolean
        Return Not data.Ismerge_idNull AndAlso data.merge_id = аccountingAll.merge_id AndAlso data.transaction_id <> аccountingAll.transaction_id
    End Function
End Class

''' <summary>
''' As AccountAllProperty, for the transactions table sorted by date.
''' </summary>
Public Class AccountInReportProperty
    Public accountingAll As InternalDS.AccountingAllRow

    Public Function Equal(ByVal data As InternalDS.AccountingAllRow) As Boolean
        Return Not data.Ismerge_idNull AndAlso data.merge_id = accountingAll.merge_id AndAlso data.transaction_id <> accountingAll.transaction_id
    End Function
End Class
