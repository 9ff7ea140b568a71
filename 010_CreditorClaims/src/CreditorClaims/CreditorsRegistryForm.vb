Namespace CreditorClaims

    ''' <summary>
    ''' The forming of the creditors' claims register as the report menu and the document
    ''' generation open it: RegistryReportForm on the procedure's saved report data. The manager,
    ''' procedure type and debtor the callers pass are those of the procedure's row, which the form
    ''' reads itself.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class CreditorsRegistryForm
        Inherits RegistryReportForm

        Public Sub New(ByVal manProcId As Guid, ByVal managerId As Guid, ByVal procedureId As Guid, ByVal debtorId As Guid, ByVal ownerId As Guid)
            MyBase.New(manProcId, RegistryReportData(manProcId), GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).p_shortname, GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0))
        End Sub

        Private Shared Function RegistryReportData(ByVal manProcId As Guid) As String
            Dim row = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            Return If(row.Isregistry_report_dataNull(), String.Empty, row.registry_report_data)
        End Function
    End Class
End Namespace
