Imports System.IO
Imports System.Text
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Reports.BO

Namespace Hashing
''' <summary>
''' Writes the planning section's appointments (a header row, then one row each) to a file of the
''' folder: an Excel workbook (via Excel, from an HTML table) or a CSV file, named by the period.
''' </summary>
Public NotInheritable Class ExportAppointments

    Private Sub New()
    End Sub

    Private Shared Function FileName(ByVal folder As String, ByVal startDate As Date, ByVal endDate As Date, ByVal extension As String) As String
        Return Path.Combine(folder, String.Format("Мероприятия {0:dd.MM.yyyy}-{1:dd.MM.yyyy}{2}", startDate, endDate, extension))
    End Function

    ''' <summary>The rows as an Excel workbook, opened when written.</summary>
    Public Shared Sub GenerationFile(ByVal owner As IWin32Window, ByVal rows As List(Of String()), ByVal folder As String, ByVal startDate As Date, ByVal endDate As Date)
        Dim html As New StringBuilder("<html><head><meta charset=""utf-8""></head><body><table border=""1"">")
        For Each row As String() In rows
            html.Append("<tr>")
            For Each cell As String In row
                html.Append("<td>").Append(Net.WebUtility.HtmlEncode(cell)).Append("</td>")
            Next
            html.Append("</tr>")
        Next
        html.Append("</table></body></html>")
        Dim htmlFile As String = FileName(folder, startDate, endDate, ".html")
        File.WriteAllText(htmlFile, html.ToString(), Encoding.UTF8)
        Dim excelFile As String = ComBO.HtmlToExcel(htmlFile, 56)
        File.Delete(htmlFile)
        If excelFile IsNot Nothing Then ComBO.OpenExcelDocument(excelFile)
    End Sub

    ''' <summary>The rows as a CSV file (";" between the fields, UTF-8); filePath gets its path.</summary>
    Public Shared Sub GenerateCSV(ByVal owner As IWin32Window, ByVal rows As List(Of String()), ByRef filePath As String, ByVal folder As String, ByVal startDate As Date, ByVal endDate As Date)
        filePath = FileName(folder, startDate, endDate, ".csv")
        File.WriteAllLines(filePath, rows.Select(Function(row) String.Join(";", row.Select(Function(cell) """" & If(cell, "").Replace("""", """""") & """"))), Encoding.UTF8)
        Alert.Info(owner, "Мероприятия сохранены в файл " & filePath)
    End Sub
End Class
End Namespace
