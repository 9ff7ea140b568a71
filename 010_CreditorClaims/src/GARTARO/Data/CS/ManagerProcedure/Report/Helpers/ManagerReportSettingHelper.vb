' Finds the short name of the procedure's type and uses it to pick a settings prefix. It then
' copies each Boolean property of ManagerReportSettings from the Settings property named prefix
' plus that property's name; for example, "ManReportKP" and "ShowExpenseSection" give
' ManReportKPShowExpenseSection.
Imports GALRIRIX.GARTARO.Data

Namespace GARTARO.Data.CS.ManagerProcedure.Report.Helpers
''' <summary>Reads the report's section settings of the procedure's type.</summary>
Public NotInheritable Class ManagerReportSettingHelper

    ' The procedure types the settings are kept for, by their short names.
    Friend Shared ReadOnly SettingPrefixes As New Dictionary(Of String, String) From {
        {"Н", "ManReportN"}, {"КП", "ManReportKP"}, {"ОД", "ManReportOD"}, {"РД", "ManReportRD"}, {"РИ", "ManReportRI"}}

    Private Sub New()
    End Sub

    Public Shared Function GetManagerReportSettings(procedure As ManagerProcedureDS.ManagerProcedureRow) As ManagerReportSettings
        Dim shortName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedure.procedure_id))
        Dim result As New ManagerReportSettings() With {.ProcedureType = shortName}
        Dim prefix As String = Nothing
        ' A type that is not in the table gets every section flag False, and only ProcedureType is
        ' set.
        If Not SettingPrefixes.TryGetValue(shortName, prefix) Then Return result
        For Each target In GetType(ManagerReportSettings).GetProperties().Where(Function(p) p.PropertyType Is GetType(Boolean))
            Dim setting = GetType(Global.GALRIRIX.GARTARO.Common.Settings).GetProperty(prefix & target.Name)
            ' A flag with no matching setting keeps its default, False.
            If setting IsNot Nothing Then target.SetValue(result, setting.GetValue(Global.GALRIRIX.GARTARO.Common.Settings.Instance))
        Next
        Return result
    End Function
End Class
End Namespace
