Namespace GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentClaimsData
''' <summary>A queue of current payments in the report's preview: its claims' count and sums.</summary>
Public Class CurrentQueueModel
    Public Property Очередь As Integer
    Public Property Количество_требований As Integer
    Public Property Сумма_требований As Decimal
    Public Property Погашено As Decimal
    Public ReadOnly Property Остаток As Decimal
        Get
            Return Сумма_требований - Погашено
        End Get
    End Property
End Class
End Namespace
