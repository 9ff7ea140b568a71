Imports GALRIRIX.GARTARO.Model.Procedures

Namespace GARTARO.Data.CS.ManagerProcedure.Report
''' <summary>The data of the manager's report (ManagerReportData.Prepare): the procedure's data with its measures and subsidiary liability records.</summary>
Public Class Информация_для_отчета_АУ
    Inherits Global.GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.Models.Информация_для_превью_отчета
    Public Property Меры As New List(Of MeasureInfo)
    Public Property Субсидиарная_ответственность As New List(Of SubsidiaryInfo)
End Class
End Namespace
