' Two radio buttons choose the export: the grid as shown ("0", the default) or all the procedure's
' transactions ("1"). The choice is copied into exportExcelModel whenever the form closes, whether
' by OK, Cancel or the close box, so the caller must check DialogResult before acting on it.
Namespace GARTARO.Data.CS.Documents.ExportExcel
''' <summary>Asks what the Excel export of the accounting section makes (exportExcelModel after OK).</summary>
Public Class FormExportExcel
    Inherits Form

    Public exportExcelModel As New ExportExcelModel()
    Private ReadOnly rbGrid As New RadioButton With {.Text = "Таблица, как она показана", .Location = New Point(12, 12), .Width = 330, .Checked = True}
    Private ReadOnly rbTransactions As New RadioButton With {.Text = "Все денежные операции процедуры", .Location = New Point(12, 38), .Width = 330}

    Public Sub New()
        Text = "Выгрузить в Excel"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False
        ClientSize = New Size(350, 105)
        Dim ok As New Button With {.Text = "OK", .Location = New Point(182, 72), .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Отмена", .Location = New Point(263, 72), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {rbGrid, rbTransactions, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Copying here rather than in the OK handler catches every way the form can close.
        exportExcelModel.ExportType = If(rbTransactions.Checked, "1", "0")
        MyBase.OnFormClosing(e)
    End Sub
End Class
End Namespace
