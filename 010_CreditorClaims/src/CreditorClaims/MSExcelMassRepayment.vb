Imports Newtonsoft.Json.Linq

Namespace CreditorClaims
''' <summary>
''' The list of the mass repayment page in Excel: the rows the page sends (a JSON array of objects,
''' one column per field) become a table that Excel opens.
''' </summary>
Public Class MSExcelMassRepayment

    Private _fileName As String

    ''' <summary>Writes the rows as an HTML table into a temporary file Excel reads.</summary>
    Public Sub SetDataInExcel(ByVal json As String)
        Dim rows = JArray.Parse(json).OfType(Of JObject)().ToList()
        Dim html As New Text.StringBuilder("<html><head><meta charset=""utf-8""></head><body><table border=""1"">")
        If rows.Count > 0 Then
            html.Append("<tr>")
            For Each field In rows(0).Properties()
                html.Append("<th>").Append(Net.WebUtility.HtmlEncode(field.Name)).Append("</th>")
            Next
            html.Append("</tr>")
        End If
        For Each row In rows
            html.Append("<tr>")
            For Each field In row.Properties()
                html.Append("<td>").Append(Net.WebUtility.HtmlEncode(field.Value.ToString())).Append("</td>")
            Next
            html.Append("</tr>")
        Next
        html.Append("</table></body></html>")
        _fileName = IO.Path.Combine(IO.Path.GetTempPath(), "MassRepayment_" & IO.Path.GetRandomFileName() & ".html")
        IO.File.WriteAllText(_fileName, html.ToString(), Text.Encoding.UTF8)
    End Sub

    ''' <summary>Opens the table written by SetDataInExcel in Excel, as a new workbook.</summary>
    Public Sub OpenExcel(ByVal json As String)
        If _fileName Is Nothing Then SetDataInExcel(json)
        Dim editor As New GALRIRIX.ReportLib.MSExcelEditor()
        editor.OpenHtml(_fileName, String.Empty, "Массовое погашение требований")
    End Sub

End Class
End Namespace
