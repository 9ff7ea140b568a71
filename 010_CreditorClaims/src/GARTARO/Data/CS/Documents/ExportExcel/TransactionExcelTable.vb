' Builds an HTML table of the procedure's accounting transactions, which Excel opens as a sheet.
' The procedure id is taken from the state when the object is created, but the rows are read from
' AccountTransactionBO.GetAll each time ToHtml runs. The header comes from Titles and each row's
' cells come from a fixed column list in the same order.
Imports System.Net
Imports System.Text
Imports GALRIRIX.GARTARO.Data.BO

Namespace GARTARO.Data.CS.Documents.ExportExcel
''' <summary>The money transactions of the state's procedure as a table (HTML, which Excel opens).</summary>
Public Class TransactionExcelTable

    Private Shared ReadOnly Titles As String() = {"Дата", "Учётная группа", "Поступление", "Расход", "Контрагент", "Категория", "Цель", "Документ", "Номер", "Дата документа", "Примечание"}

    Private ReadOnly _manProcId As Guid
    Public ReadOnly Property Model As ExportExcelModel

    Public Sub New(ByVal state As Global.CreditorClaims.GartaroState, ByVal model As ExportExcelModel)
        _manProcId = state.ManProcId
        Me.Model = model
    End Sub

    ''' <summary>
    ''' Null cells are empty. Dates use the current culture's short date. Decimal and Double values
    ''' use two decimals with group separators. Only the remaining values are HTML-encoded, since
    ''' dates and numbers contain no markup.
    ''' </summary>
    Private Shared Function Cell(ByVal row As DataRow, ByVal column As String) As String
        If row.IsNull(column) Then Return String.Empty
        Dim value = row(column)
        If TypeOf value Is Date Then Return CDate(value).ToShortDateString()
        If TypeOf value Is Decimal OrElse TypeOf value Is Double Then Return CDec(value).ToString("N2")
        Return WebUtility.HtmlEncode(value.ToString())
    End Function

    Public Function ToHtml() As String
        Dim html As New StringBuilder("<html><head><meta charset=""utf-8""></head><body><table border=""1""><tr>")
        For Each title In Titles
            html.Append("<th>").Append(title).Append("</th>")
        Next
        html.Append("</tr>")
        For Each row As DataRow In AccountTransactionBO.GetAll(_manProcId, Guid.Empty, False).AccountingAll.Rows
            html.Append("<tr>")
            ' These eleven columns match the eleven Titles one to one; adding or moving a column
            ' means changing both lists in the same order.
            For Each column In {"transaction_date", "account_name", "income", "outcome", "payer", "category", "subcategory", "doctype", "docnum", "docdate", "notes"}
                html.Append("<td>").Append(Cell(row, column)).Append("</td>")
            Next
            html.Append("</tr>")
        Next
        Return html.Append("</table></body></html>").ToString()
    End Function

End Class
End Namespace
