Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Data.CS.ImportBankAccount.Validation
''' <summary>The steps of an accounts import after the check: showing what can't be imported, and the accounts' states.</summary>
Public NotInheritable Class DebtorAccountValidationHelper

    ''' <summary>
    ''' Lists the accounts that are not correct with the reason; True when the user imports the
    ''' correct ones. The account dialog's arguments are those the accounts would be edited with.
    ''' </summary>
    Public Shared Function ShowInvalidAccountDataForm(ByVal accounts As DebtorAccountSortedByValidationCollection, ByVal licenseId As String, ByVal maxSupportDate As Date,
                                                      ByVal bridge As IDebtorAccountBridge, ByVal debtorAccounts As DeptorAccountDS, ByVal manProcId As Guid, ByVal debtorId As Guid, ByVal owner As IWin32Window) As Boolean
        Return ShowInvalidAccountDataForm(accounts, owner)
    End Function

    Public Shared Function ShowInvalidAccountDataForm(ByVal accounts As DebtorAccountSortedByValidationCollection, ByVal owner As IWin32Window) As Boolean
        Using form As New Form With {.Text = "Счета, которые не будут импортированы", .Size = New Size(700, 350), .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False}
            Dim list As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
            list.Columns.Add("Номер счёта", 180)
            list.Columns.Add("Банк", 200)
            list.Columns.Add("Причина", 290)
            For Each account As DebtorBankAccount In accounts(ValidationStatus.Invalid).Concat(accounts(ValidationStatus.Duplicate))
                list.Items.Add(New ListViewItem({account.AccountNumber, account.BankName, accounts.Reason(account)}))
            Next
            Dim okButton As New Button With {.Text = String.Format("Импортировать остальные ({0})", accounts(ValidationStatus.Correct).Count), .AutoSize = True, .DialogResult = DialogResult.OK, .Enabled = accounts(ValidationStatus.Correct).Any()}
            Dim cancelButton As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
            Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom}
            buttons.Controls.AddRange({cancelButton, okButton})
            form.Controls.Add(list)
            form.Controls.Add(buttons)
            form.CancelButton = cancelButton
            Return form.ShowDialog(owner) = DialogResult.OK
        End Using
    End Function

    ''' <summary>An account in a liquidated bank is closed.</summary>
    Public Shared Sub PrepareLiquidatedBankStatuses(ByVal accounts As DebtorAccountSortedByValidationCollection)
        For Each account As DebtorBankAccount In accounts(ValidationStatus.Correct).Where(Function(a) a.IsBankLiquidated)
            account.BankAccountStatus = DebtorBankAccountStatus.Closed
        Next
    End Sub

    ''' <summary>An account whose state is empty or not one of Открыт, Заблокирован, Закрыт is taken as open.</summary>
    Public Shared Sub PrepareUnknownStatuses(ByVal accounts As DebtorAccountSortedByValidationCollection)
        Dim known = {DebtorBankAccountStatus.Open, DebtorBankAccountStatus.Blocked, DebtorBankAccountStatus.Closed}
        For Each account As DebtorBankAccount In accounts(ValidationStatus.Correct).Where(Function(a) Not known.Contains(a.BankAccountStatus))
            account.BankAccountStatus = DebtorBankAccountStatus.Open
            account.StatusDate = String.Empty
        Next
    End Sub

End Class
End Namespace
