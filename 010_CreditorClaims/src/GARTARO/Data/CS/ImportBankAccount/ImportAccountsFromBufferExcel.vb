Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Data.CS.ImportBankAccount
''' <summary>
''' Reads the debtor's accounts copied from a spreadsheet (the clipboard's text, one account a row,
''' columns as ImportAccountForm lists them: number, bank, BIK, state, state date, opening date, note).
''' A row whose number holds no digit (a heading) is skipped.
''' </summary>
Public Class ImportAccountsFromBufferExcel

    Public Function ImportFromBuffer() As IEnumerable(Of DebtorBankAccount)
        Dim accounts As New List(Of DebtorBankAccount)
        If Not Clipboard.ContainsText() Then Return accounts
        For Each line In Clipboard.GetText().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim cells = line.Split(ControlChars.Tab).Select(Function(text) text.Trim().Trim(""""c).Trim()).ToArray()
            If Not cells(0).Any(Function(c) Char.IsDigit(c)) Then Continue For
            Dim cell = Function(index As Integer) If(index < cells.Length, cells(index), String.Empty)
            accounts.Add(New DebtorBankAccount With {
                .AccountNumber = New String(cells(0).Where(Function(c) Char.IsDigit(c)).ToArray()),
                .BankName = cell(1), .BankBik = cell(2), .BankAccountStatus = cell(3), .StatusDate = cell(4),
                .OpenDate = cell(5), .Note = cell(6)})
        Next
        Return accounts
    End Function

End Class
End Namespace
