' Runs the export on a worker thread through ThreadProc. StartGeneratingProcess sets the progress
' message, creates the thread on Generate and starts it. Generate writes the table's HTML to a
' temp file, has ComBO.HtmlToExcel convert it, deletes the HTML and opens the workbook with the
' program registered for it. Any exception goes to ErrorThread instead of escaping the thread.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports GALRIRIX.Common.Sys
Imports GALRIRIX.GARTARO.Reports.BO

Namespace GARTARO.Data.CS.Documents.ExportExcel
''' <summary>Makes the workbook of the table in the background (a FormProgress shows it) and opens it.</summary>
Public Class ExportExcelController
    Inherits ThreadProc

    Private ReadOnly _owner As Form
    Private ReadOnly _table As TransactionExcelTable

    Public Sub New(ByVal owner As Form, ByVal table As TransactionExcelTable)
        _owner = owner
        _table = table
    End Sub

    Public Sub StartGeneratingProcess()
        ProcArgs.Message = "Формирование документа..."
        CurrentThread = New Thread(AddressOf Generate)
        Start()
    End Sub

    Private Sub Generate()
        Try
            ' The timestamp to the second keeps one export's temp file apart from another's.
            Dim htmlFile = Path.Combine(Path.GetTempPath(), String.Format("Денежные операции {0:yyyyMMdd_HHmmss}.html", Date.Now))
            File.WriteAllText(htmlFile, _table.ToHtml(), Encoding.UTF8)
            Dim workbook = ComBO.HtmlToExcel(htmlFile)
            File.Delete(htmlFile)
            ' When the conversion returns Nothing, nothing is opened, yet the state is still set
            ' to Completed.
            If workbook IsNot Nothing Then Process.Start(New ProcessStartInfo(workbook) With {.UseShellExecute = True})
            ProcArgs.State = State.Completed
        Catch ex As Exception
            ErrorThread(ex)
        End Try
    End Sub

End Class
End Namespace
