Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Domain.Accounts
''' <summary>An accounting group (an Account row) with the debtor's bank accounts that feed it, as its web page edits it (JSON).</summary>
Public Class AccountGroupInfo
    Public Property AccountName As String = String.Empty
    Public Property Notes As String = String.Empty
    Public Property InReport As Boolean
    Public Property BankAccounts As List(Of DebtorBankAccount) = New List(Of DebtorBankAccount)
End Class
End Namespace
