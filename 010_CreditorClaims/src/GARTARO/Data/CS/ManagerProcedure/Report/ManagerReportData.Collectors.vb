Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Procedures
Imports Newtonsoft.Json

Namespace GARTARO.Data.CS.ManagerProcedure.Report
''' <summary>
''' The parts of the manager's report that the preview page loads again after the user has edited
''' them in a form (ManagerReportPreviewForm): each one as it is stored, for the page's JSON.
''' </summary>
Partial Public Class ManagerReportData

    Public Shared Function SubsidiaryDataCollect(manProcId As Guid) As List(Of SubsidiaryInfo)
        Dim procedure = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        If procedure.IssubsidiaryNull OrElse String.IsNullOrEmpty(procedure.subsidiary) Then Return New List(Of SubsidiaryInfo)
        Return JsonConvert.DeserializeObject(Of List(Of SubsidiaryInfo))(procedure.subsidiary)
    End Function

    ''' <summary>The procedure, debtor and manager data of the report (the manager's part changed).</summary>
    Public Shared Function ManagerDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As Object
        Return Global.GALRIRIX.GARTARO.CaseBook.Report.Xml.ReportInfoXmlBuilder.CollectData(procedure.manproc_id, True)
    End Function

    ''' <summary>The procedure, debtor and manager data of the report (the court case's part changed).</summary>
    Public Shared Function CourtCaseDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As Object
        Return Global.GALRIRIX.GARTARO.CaseBook.Report.Xml.ReportInfoXmlBuilder.CollectData(procedure.manproc_id, True)
    End Function

    ''' <summary>The procedure, debtor and manager data of the report (the debtor's part changed).</summary>
    Public Shared Function DebtorDataCollect(manProcId As Guid, debtorId As Guid, procedureId As Guid) As Object
        Return Global.GALRIRIX.GARTARO.CaseBook.Report.Xml.ReportInfoXmlBuilder.CollectData(manProcId, True)
    End Function

    ''' <summary>Whether the debts' restructuring plan is approved.</summary>
    Public Shared Function RestructPlanCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As Object
        Return New With {.rd_plan_is_approved = Not procedure.Isrd_plan_is_approvedNull AndAlso procedure.rd_plan_is_approved}
    End Function

    ''' <summary>The persons the manager engaged: who, by which contract, for what sum.</summary>
    Public Shared Function ManagerTeamDataCollect(manProcId As Guid) As List(Of Object)
        Return ManagerProcedureTeamBO.GetAll(manProcId).ManagerProcedureTeam.Select(Function(row) CObj(New With {
            .contractor = ManagerProcedureTeamBO.SafeGetContractor(row, True), .contract = ManagerProcedureTeamBO.SafeGetContractLine(row),
            .amount = ManagerProcedureTeamBO.SafeGetContractAmount(row, False)})).ToList()
    End Function

    Public Shared Function AppealDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As List(Of AppealItem)
        Return JsonConvert.DeserializeObject(Of List(Of AppealItem))(ManagerProcedureBO.GetAppealsJsonByManprocId(procedure.manproc_id))
    End Function

    Public Shared Function MeasureDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As List(Of MeasureInfo)
        If procedure.IsmeasureNull OrElse String.IsNullOrEmpty(procedure.measure) Then Return New List(Of MeasureInfo)
        Return JsonConvert.DeserializeObject(Of List(Of MeasureInfo))(procedure.measure)
    End Function

    ''' <summary>The holder of the debtor's shareholders register (the procedure's owner contact); Nothing without one.</summary>
    Public Shared Function RegistryHolderDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As Object
        If procedure.Isowner_contact_idNull Then Return Nothing
        Dim contacts = ContactBO.GetById(procedure.owner_contact_id, Nothing).Contact
        If contacts.Count = 0 Then Return Nothing
        Return New With {.contactId = procedure.owner_contact_id, .name = ContactBO.GetContactName(procedure.owner_contact_id, True, False),
                         .address = ContactBO.GetContactPostAddressFromRow(contacts(0))}
    End Function

    ''' <summary>The register's data for the report as the register form stored it (JSON); Nothing without it.</summary>
    Public Shared Function RegistryInfoDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As Object
        If procedure.Isregistry_report_dataNull OrElse String.IsNullOrEmpty(procedure.registry_report_data) Then Return Nothing
        Return JsonConvert.DeserializeObject(procedure.registry_report_data)
    End Function

    Public Shared Function WorkerDataCollect(procedure As ManagerProcedureDS.ManagerProcedureRow) As DataTable
        Return WorkerBO.GetByDeptorId(procedure.deptor_id).Worker
    End Function

    Public Shared Function GetDebtorBankAccountsDataCollect(manProcId As Guid, debtorId As Guid) As List(Of Object)
        Return DeptorAccountBO.GetDebtorAccountsInfo(debtorId)
    End Function

    Public Shared Function DebtorBankCardsDataCollect(debtorId As Guid) As DataTable
        Return DebtorBankCardBO.GetByDebtorId(debtorId).DebtorBankCard
    End Function
End Class
End Namespace
