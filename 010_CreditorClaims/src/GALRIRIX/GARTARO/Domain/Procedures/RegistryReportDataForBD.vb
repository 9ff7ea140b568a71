Namespace GALRIRIX.GARTARO.Domain.Procedures
    ''' <summary>The registry report as its page sends it back to be stored for the procedure (the fields of RegistryReportData).</summary>
    Public Class RegistryReportDataForBD
        Inherits GALRIRIX.GARTARO.ManagerProcedureSerialization.RegistryReportData
    End Class
End Namespace
