Namespace GARTARO.Data.CS.ManagerProcedure.Report
''' <summary>
''' Which sections the manager's report of the procedure shows (the user's settings per procedure
''' type: Settings.ManReport&lt;type&gt;Show&lt;section&gt;Section); a section the type has no setting for is off.
''' </summary>
Public Class ManagerReportSettings
    Public Property ProcedureType As String
    Public Property ShowActionReportSection As Boolean
    Public Property ShowCompleteMeetingsSection As Boolean
    Public Property ShowCurrentClaimsSection As Boolean
    Public Property ShowExpenseSection As Boolean
    Public Property ShowMailsSection As Boolean
    Public Property ShowOtherDataSection As Boolean
    Public Property ShowSubsidiarySection As Boolean
    Public Property ShowLivingWageSection As Boolean
End Class
End Namespace
