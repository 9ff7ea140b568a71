Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData

Namespace GALRIRIX.GARTARO.CaseBook.DatamartExport.Xml.ReportPreviewModels
''' <summary>Fills the registry part of the report's preview from the procedure's claims.</summary>
Public Class OperatingInfoXmlPreview

    ''' <summary>The table of queues as it stands today; withClaims lists each queue's claims too.</summary>
    Public Function FillOperationInfo(manProcId As Guid, withClaims As Boolean) As Информация_для_превью_отчета_реестр_требований_кредиторов
        Dim debtorId = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).deptor_id
        Return New Информация_для_превью_отчета_реестр_требований_кредиторов() With {
            .Дата_реестра = Global.GARTARO.Data.CS.ManagerProcedure.Report.Helpers.XMLModelDateHelper.GetDateString(Date.Today),
            .Очереди = RegistryFacade.GetQueueTable(New RegistryTotalsArgs(manProcId), Date.Now, withClaims, debtorId, False)}
    End Function
End Class
End Namespace
