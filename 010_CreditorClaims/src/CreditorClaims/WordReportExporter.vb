Imports System.IO
Imports System.Text.RegularExpressions
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Reports.BO

Namespace CreditorClaims
''' <summary>Puts the manager's report (the preview page's HTML) into Word: opens it there, or saves it as PDF.</summary>
Public Class WordReportExporter

    ''' <param name="addSign">Whether the signature images stay in the content; without it images are left out.</param>
    ''' <param name="toPdf">Save as PDF under pdfFileName instead of opening the document.</param>
    Public Sub ShowManagerReportInWord(ByVal manProcId As Guid, ByVal reportDate As Date, ByVal procedureName As String, ByVal addSign As Boolean, ByVal html As String, ByVal toPdf As Boolean, ByVal pdfFileName As String)
        If Not addSign Then html = Regex.Replace(html, "<img[^>]*>", String.Empty, RegexOptions.IgnoreCase)
        Dim title As String = "Отчет арбитражного управляющего" & If(String.IsNullOrEmpty(procedureName), "", " (" & procedureName & ")") & " от " & reportDate.ToString("dd.MM.yyyy")
        Dim htmlFile As String = Path.Combine(Path.GetTempPath(), Util.NormalizeFileName(title) & ".html")
        File.WriteAllText(htmlFile, html, Text.Encoding.UTF8)
        Dim documentFile As String = ComBO.HtmlToWord(htmlFile, False)
        If toPdf Then
            ComBO.TryConvertDocToPdf(documentFile, pdfFileName)
        Else
            ComBO.OpenWordDocument(documentFile)
        End If
    End Sub
End Class
End Namespace
