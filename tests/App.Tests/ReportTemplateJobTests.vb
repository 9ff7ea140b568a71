' Sets the report library's template and temp folders from the program settings, loads the
' template metadata, and checks that each listed template's form file exists. It then exports one
' HTML report in skeleton mode and finds the new file by comparing the temp folder with a
' snapshot.
Imports System.IO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Reports

Public Class ReportTemplateJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' The start reads the template metadata shipped beside the program (InitReportLib), finds every
    ' template it names, and a report given as HTML is generated through it.
    <Fact>
    Public Sub TheShippedTemplateMetadataGeneratesAnHtmlReport()
        GALRIRIX.ReportLib.Config.TheInstance.TplDir = Path.Combine(Settings.Instance.AXsltTemplateRoot, "ngeneration")
        GALRIRIX.ReportLib.Config.TheInstance.TmpDir = Settings.Instance.TempFolder
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.LoadDocumentMetainfo()
        Documents.TheInstance.Init()
        For Each id In {"common::grid_report", "common::grid_report_word", "common::html_report_doc", "common::registry_current"}
            Assert.True(File.Exists(GALRIRIX.ReportLib.DocumentFactory.TheInstance.GetMetaInfo(id).Form), id)
        Next

        ' This snapshot lets the one new report be isolated later. Single() fails if the export
        ' wrote no file or more than one.
        Dim before = Directory.GetFiles(Settings.Instance.TempFolder, "*.html")
        GALRIRIX.ReportLib.Config.TheInstance.SkeletonMode = True
        Try
            CreditorClaims.WinFormsHelpers.ExportHtmlReport("Отчет", "<p>Итого к выплате 100</p>")
        Finally
            ' Skeleton mode is reset even if the export throws, so the shared Config instance does
            ' not carry it into other tests.
            GALRIRIX.ReportLib.Config.TheInstance.SkeletonMode = False
        End Try
        Dim report = Directory.GetFiles(Settings.Instance.TempFolder, "*.html").Except(before).Single()
        Assert.Contains("Итого к выплате 100", File.ReadAllText(report, GALRIRIX.ReportLib.Document.Encoding))
    End Sub
End Class
