' Writes a small HTML file to the temp folder, converts it with ComBO.HtmlToWord, and expects a
' .doc of the same name holding the same text.
Imports System.IO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Reports.BO
Imports Xunit

Public Class WordExportTests

    <Fact>
    Public Sub A_generated_html_document_is_saved_as_a_Word_document_beside_it()
        Dim html As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".html")
        File.WriteAllText(html, "<html><body><p>Уведомление кредиторам</p></body></html>")
        Dim inHtml As Boolean = Settings.Instance.AGenerateDocsInHtml
        ' Settings.Instance is shared, so the old value is kept and put back in Finally for the
        ' other tests.
        Settings.Instance.AGenerateDocsInHtml = False
        Try
            Dim doc As String = ComBO.HtmlToWord(html)

            Assert.Equal(Path.ChangeExtension(html, ".doc"), doc)
            Assert.Contains("Уведомление кредиторам", File.ReadAllText(doc))
        Finally
            Settings.Instance.AGenerateDocsInHtml = inHtml
        End Try
    End Sub
End Class
