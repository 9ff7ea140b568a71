' Converts an accounting group between its AccountDS row, together with the debtor's bank
' accounts, and the AccountGroupInfo model. A group's accounts are the debtor account rows whose
' account_type equals the group's account_group. Writing only updates account rows that already
' exist and sets their starting balance from text. Summing by type loads the accounts of a
' procedure on its own.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Domain.Accounts

Namespace GARTARO.Data.CS.Account.Model
''' <summary>Moves an accounting group between its Account row with the debtor's accounts of its purpose and AccountGroupInfo.</summary>
Public NotInheritable Class AccountGroupInfoHelper

    Private Sub New()
    End Sub

    Private Shared Function GroupAccounts(ByVal row As AccountDS.AccountRow, ByVal debtorAccounts As DeptorAccountDS) As IEnumerable(Of DeptorAccountDS.DeptorAccountRow)
        ' Deleted rows are skipped because reading their columns throws, and a null type or null
        ' group matches nothing. For example, a group with account_group 3 gathers the accounts
        ' whose type is 3.
        Return debtorAccounts.DeptorAccount.Where(Function(account) account.RowState <> DataRowState.Deleted AndAlso Not account.Isaccount_typeNull() AndAlso
                                                     Not row.Isaccount_groupNull() AndAlso account.account_type = row.account_group)
    End Function

    Public Shared Function GetAccountGroupInfo(ByVal row As AccountDS.AccountRow, ByVal debtorAccounts As DeptorAccountDS) As AccountGroupInfo
        Return New AccountGroupInfo With {
            .AccountName = DBCommon.StringDBValue(row, "account_name"),
            .Notes = DBCommon.StringDBValue(row, "notes"),
            .InReport = Not row.IsinreportNull() AndAlso row.inreport,
            .BankAccounts = GroupAccounts(row, debtorAccounts).Select(Function(account) DebtorAccountHelper.GetDebtorBankAccount(account)).ToList()}
    End Function

    ''' <summary>Writes the group's name, note and report flag into the row, and its accounts (with their starting balances) into theirs.</summary>
    Public Shared Sub FillAccountGroupInfo(ByVal info As AccountGroupInfo, ByVal row As AccountDS.AccountRow, ByVal debtorAccounts As DeptorAccountDS)
        row.account_name = info.AccountName
        row.notes = info.Notes
        row.inreport = info.InReport
        For Each bankAccount In If(info.BankAccounts, New List(Of Global.GARTARO.Domain.Debtor.BankAccount.DebtorBankAccount))
            ' Matches on the Guid's ToString form, lowercase with hyphens, so the model's id must
            ' be in that form. Accounts with no matching row are skipped, never added.
            Dim accountRow = debtorAccounts.DeptorAccount.FirstOrDefault(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.deptor_account_id.ToString() = bankAccount.DebtorBankAccountId)
            If accountRow Is Nothing Then Continue For
            DebtorAccountHelper.FillDebtorAccountRow(bankAccount, accountRow)
            Dim balance As Decimal
            ' Parsed with Russian number rules, so "1234,50" becomes 1234.50, and empty or
            ' unparsable text sets the column to DBNull. This is written after
            ' FillDebtorAccountRow, so it is this value that stays.
            If Decimal.TryParse(bankAccount.StartingBalance, Globalization.NumberStyles.Number, Globalization.CultureInfo.GetCultureInfo("ru-RU"), balance) Then
                accountRow.starting_balance = balance
            Else
                accountRow("starting_balance") = DBNull.Value
            End If
        Next
    End Sub

    ''' <summary>The starting balances of the procedure's debtor's accounts of the purpose, summed.</summary>
    Public Shared Function GetBalanceSumByType(ByVal manProcId As Guid, ByVal accountType As AccountTypeEnum) As Decimal
        ' Rows with no type or no balance are left out, and no rows sum to 0. For example,
        ' balances of 100 and 250.50 plus one null give 350.50.
        Return DeptorAccountBO.GetByManprocId(manProcId).DeptorAccount.
            Where(Function(account) Not account.Isaccount_typeNull() AndAlso account.account_type = accountType AndAlso Not account.Isstarting_balanceNull()).
            Sum(Function(account) account.starting_balance)
    End Function

End Class
End Namespace
