Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers

Namespace GARTARO.Data.CS.ManagerProcedure.Report
''' <summary>Gathers the data of the manager's report of a procedure.</summary>
Partial Public Class ManagerReportData

    ''' <summary>
    ''' The report's data: the procedure, debtor and manager, the measures taken and the subsidiary
    ''' liability records. applySectionSettings leaves out the subsidiary section where the user's
    ''' settings for the procedure's type hide it.
    ''' </summary>
    Public Shared Function Prepare(manProcId As Guid, applySectionSettings As Boolean) As Информация_для_отчета_АУ
        Dim report = Global.GALRIRIX.GARTARO.CaseBook.Report.Xml.ReportInfoXmlBuilder.Fill(New Информация_для_отчета_АУ(), manProcId, True)
        Dim procedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        If Not procedure.IsmeasureNull AndAlso Not String.IsNullOrEmpty(procedure.measure) Then
            report.Меры = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of MeasureInfo))(procedure.measure)
        End If
        Dim showSubsidiary = Not applySectionSettings OrElse ManagerReportSettingHelper.GetManagerReportSettings(procedure).ShowSubsidiarySection
        If showSubsidiary AndAlso Not procedure.IssubsidiaryNull AndAlso Not String.IsNullOrEmpty(procedure.subsidiary) Then
            report.Субсидиарная_ответственность = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of SubsidiaryInfo))(procedure.subsidiary)
        End If
        Return report
    End Function
End Class
End Namespace
