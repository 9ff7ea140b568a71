Namespace GALRIRIX.GARTARO.Data.BO
    ''' <summary>The account categories a transaction form works with (the form only keeps one per transaction).</summary>
    Public Class AccountCategoryCash
        ''' <summary>The documents that identify a person (category type P), as id and name.</summary>
        Public ReadOnly Property PassportCategories As List(Of KeyValue)
            Get
                Dim result As New List(Of KeyValue)
                For Each row As AccountDS.AccountCategoryRow In AccountCategoryBO.GetByType("P").AccountCategory
                    result.Add(New KeyValue(row.category_id, row.category_name))
                Next
                Return result
            End Get
        End Property
    End Class
End Namespace
