Namespace GARTARO.Domain.Debtor.BankAccount
''' <summary>
''' A debtor's bank account as the account dialog and the web pages exchange it (text values, also
''' as JSON); DebtorAccountHelper moves it to and from a DeptorAccount row.
''' </summary>
Public Class DebtorBankAccount
    ''' <summary>The row's id as text; empty for an account not stored yet.</summary>
    Public Property DebtorBankAccountId As String = String.Empty
    Public Property BankContactId As String = String.Empty
    Public Property BankName As String = String.Empty
    Public Property BankBik As String = String.Empty
    ''' <summary>The bank is liquidated (as the bank directory tells on import).</summary>
    Public Property IsBankLiquidated As Boolean
    Public Property AccountNumber As String = String.Empty
    ''' <summary>The purpose (DeptorAccount.account_type) as a number.</summary>
    Public Property BankAccountPurpose As String = "0"
    ''' <summary>"Открыт", "Заблокирован" or "Закрыт".</summary>
    Public Property BankAccountStatus As String = DebtorBankAccountStatus.Open
    ''' <summary>The date of the closing or blocking (dd.MM.yyyy), empty for an open account.</summary>
    Public Property StatusDate As String = String.Empty
    Public Property OpenDate As String = String.Empty
    Public Property IsMain As Boolean
    Public Property Note As String = String.Empty
    Public Property StartingBalance As String = String.Empty
    Public Property Remainder As String = String.Empty
    Public Property BalanceOnDate As String = String.Empty
End Class

''' <summary>The texts of DebtorBankAccount.BankAccountStatus.</summary>
Public NotInheritable Class DebtorBankAccountStatus
    Public Const Open As String = "Открыт"
    Public Const Blocked As String = "Заблокирован"
    Public Const Closed As String = "Закрыт"
End Class
End Namespace
