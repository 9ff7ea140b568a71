' Formats a date as two-digit day, two-digit month and four-digit year, joined by dots, whatever
' the user's culture.
Namespace GARTARO.Data.CS.ManagerProcedure.Report.Helpers
''' <summary>Dates as the report's models hold them.</summary>
Public NotInheritable Class XMLModelDateHelper

    Private Sub New()
    End Sub

    Public Shared Function GetDateString(value As DateTime) As String
        Return value.ToString("dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
End Namespace
