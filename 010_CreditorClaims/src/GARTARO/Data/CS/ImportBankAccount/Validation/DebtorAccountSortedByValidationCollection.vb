' Splits the imported accounts into one list per ValidationStatus at construction and again on
' each UpdateStatuses call, and stores a reason for every account that is not correct. Each sort
' creates new lists, so a list taken from the indexer before a later sort does not show its
' result. The numbers the debtor already has are captured once, at construction.
Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Data.CS.ImportBankAccount.Validation
''' <summary>
''' The imported accounts sorted by their check (ValidationStatus): a number of 20 digits and a
''' known bank; an account whose number the debtor (or an earlier row) already has is a duplicate.
''' Reason gives why an account is not correct.
''' </summary>
Public Class DebtorAccountSortedByValidationCollection

    Private ReadOnly _existingNumbers As HashSet(Of String)
    Private ReadOnly _accounts As List(Of DebtorBankAccount)
    Private ReadOnly _groups As New Dictionary(Of ValidationStatus, List(Of DebtorBankAccount))
    Private ReadOnly _reasons As New Dictionary(Of DebtorBankAccount, String)

    Public Sub New(ByVal existing As DeptorAccountDS, ByVal accounts As IEnumerable(Of DebtorBankAccount))
        ' Deleted rows and null numbers are left out; numbers are trimmed so that padded database
        ' values match imported digits.
        _existingNumbers = New HashSet(Of String)(existing.DeptorAccount.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso Not r.IsNull("account")).Select(Function(r) r.account.Trim()))
        _accounts = accounts.ToList()
        Sort()
    End Sub

    Default Public ReadOnly Property Item(ByVal status As ValidationStatus) As List(Of DebtorBankAccount)
        Get
            ' Sort creates a list for every enum value, so every status is present here.
            Return _groups(status)
        End Get
    End Property

    Public ReadOnly Property HasInvalidData As Boolean
        Get
            Return _groups(ValidationStatus.Invalid).Any() OrElse _groups(ValidationStatus.Duplicate).Any()
        End Get
    End Property

    Public Function Reason(ByVal account As DebtorBankAccount) As String
        ' Correct accounts have no reason and give an empty string.
        Return If(_reasons.ContainsKey(account), _reasons(account), String.Empty)
    End Function

    ''' <summary>Sorts the accounts again, after their data or states were changed.</summary>
    Public Sub UpdateStatuses()
        Sort()
    End Sub

    Private Sub Sort()
        _reasons.Clear()
        For Each status As ValidationStatus In [Enum].GetValues(GetType(ValidationStatus))
            _groups(status) = New List(Of DebtorBankAccount)
        Next
        ' The set is seeded with the debtor's numbers, so an owned number is a duplicate. Among
        ' imported rows with the same new number, the first is Correct and the later ones are
        ' Duplicate.
        Dim seen As New HashSet(Of String)(_existingNumbers)
        For Each account As DebtorBankAccount In _accounts
            Dim problems As New List(Of String)
            ' Only the length is checked, because the clipboard import keeps digits only. Invalid
            ' accounts never reach the duplicate check, so their numbers do not enter the set. An
            ' account with 19 digits and no bank gets both reasons, joined by a comma.
            If account.AccountNumber.Length <> 20 Then problems.Add("номер счёта должен состоять из 20 цифр")
            If String.IsNullOrEmpty(account.BankContactId) Then problems.Add("банк не найден среди контрагентов")
            If problems.Count > 0 Then
                _groups(ValidationStatus.Invalid).Add(account)
                _reasons(account) = String.Join(", ", problems)
            ElseIf Not seen.Add(account.AccountNumber) Then
                _groups(ValidationStatus.Duplicate).Add(account)
                _reasons(account) = "счёт уже есть у должника"
            Else
                _groups(ValidationStatus.Correct).Add(account)
            End If
        Next
    End Sub

End Class
End Namespace
