Namespace CreditorClaims
''' <summary>The collector of the manager's, debtor's, court case's, appeals' and register holder's data of the report: ManagerReportData.</summary>
Public Class GetManDebtCourtAppealRegholder
    Inherits GARTARO.Data.CS.ManagerProcedure.Report.ManagerReportData
End Class
End Namespace
