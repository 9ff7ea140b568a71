Namespace GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData
''' <summary>The creditors' claims registry for the preview of the manager's report: the table of queues with the total last.</summary>
Public Class Информация_для_превью_отчета_реестр_требований_кредиторов
    Public Property Дата_реестра As String
    Public Property Очереди As List(Of Global.GALRIRIX.GARTARO.Data.QueueItem)
End Class
End Namespace
