' Edits one DebtorBankAccount in a dialog. The caller sets DebtorBankAccount before showing the
' form, because OnLoad copies it into the controls once. The bank button replaces the bank through
' the bridge. OK validates the input, copies the controls back into the account, then finds or
' creates the matching DeptorAccount row and fills it through
' DebtorAccountHelper.FillDebtorAccountRow. The account set belongs to the caller and is changed
' in place; saveToDatabase and the debtor id decide whether it is also stored.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Data.CS.Debtor.Forms
''' <summary>
''' A debtor's bank account: its bank (the bank's contact card, through the bridge), number,
''' purpose, state with its date, opening date, main flag and note. OK writes it into the given
''' account set (a new row when DebtorBankAccount has no id) and stores the set, unless
''' saveToDatabase is False and the debtor is not stored yet (a new debtor's card, whose accounts
''' get the debtor's id when the card stores the debtor); DebtorBankAccount then holds the row's id.
''' </summary>
Public Class FormDebtorAccount
    Inherits Form

    ''' <summary>
    ''' Each item pairs an AccountTypeEnum value with its caption. The account keeps the value as
    ''' number text, and the combo's indexes match this array's indexes.
    ''' </summary>
    Private Shared ReadOnly Purposes As KeyValuePair(Of Integer, String)() = {
        New KeyValuePair(Of Integer, String)(DBCommon.AccountTypeEnum.Base, "Основной"),
        New KeyValuePair(Of Integer, String)(DBCommon.AccountTypeEnum.Earnest, "Для задатков"),
        New KeyValuePair(Of Integer, String)(DBCommon.AccountTypeEnum.Pledge, "Залоговый")}

    Private ReadOnly _bridge As IDebtorAccountBridge
    Private ReadOnly _accounts As DeptorAccountDS
    Private ReadOnly _debtorId As Guid
    Private ReadOnly _saveToDatabase As Boolean

    Private ReadOnly BankBox As New TextBox With {.ReadOnly = True, .Width = 300}
    Private ReadOnly BankButton As New Button With {.Text = "...", .Width = 30}
    Private ReadOnly AccountBox As New TextBox With {.Width = 330, .MaxLength = 20}
    Private ReadOnly PurposeCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 330, .DisplayMember = "Value"}
    Private ReadOnly StatusCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 150}
    Private ReadOnly StatusDateBox As New MaskedTextBox With {.Mask = "00\.00\.0000", .Width = 90}
    Private ReadOnly OpenDateBox As New MaskedTextBox With {.Mask = "00\.00\.0000", .Width = 90}
    Private ReadOnly MainCheck As New CheckBox With {.Text = "Основной счёт", .AutoSize = True}
    Private ReadOnly NoteBox As New TextBox With {.Multiline = True, .Width = 330, .Height = 60}

    ''' <summary>licenseId and maxSupportDate are those of the bank search; the bank is chosen through its contact card here.</summary>
    Public Sub New(ByVal licenseId As String, ByVal maxSupportDate As Date, ByVal bridge As IDebtorAccountBridge, ByVal accounts As DeptorAccountDS,
                   ByVal manProcId As Guid, ByVal debtorId As Guid, ByVal saveToDatabase As Boolean)
        _bridge = bridge
        _accounts = accounts
        _debtorId = debtorId
        _saveToDatabase = saveToDatabase
        InitializeComponent()
    End Sub

    ''' <summary>The account shown; after OK the one written, with the row's id.</summary>
    Public Property DebtorBankAccount As DebtorBankAccount = New DebtorBankAccount()

    Private Sub InitializeComponent()
        Text = "Счёт должника"
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        PurposeCombo.Items.AddRange(Purposes.Cast(Of Object).ToArray())
        StatusCombo.Items.AddRange({DebtorBankAccountStatus.Open, DebtorBankAccountStatus.Blocked, DebtorBankAccountStatus.Closed})
        Dim okButton As New Button With {.Text = "ОК", .DialogResult = DialogResult.None}
        Dim bankPanel As New FlowLayoutPanel With {.AutoSize = True, .Margin = Padding.Empty}
        bankPanel.Controls.AddRange({BankBox, BankButton})
        Dim statusPanel As New FlowLayoutPanel With {.AutoSize = True, .Margin = Padding.Empty}
        statusPanel.Controls.AddRange({StatusCombo, New Label With {.Text = "с", .AutoSize = True, .Padding = New Padding(0, 5, 0, 0)}, StatusDateBox})
        Global.CreditorClaims.DialogLayout.AddFieldsTable(Me, {Tuple.Create("Банк", CType(bankPanel, Control)), Tuple.Create("Номер счёта", CType(AccountBox, Control)),
                          Tuple.Create("Назначение", CType(PurposeCombo, Control)), Tuple.Create("Состояние", CType(statusPanel, Control)),
                          Tuple.Create("Дата открытия", CType(OpenDateBox, Control)), Tuple.Create("", CType(MainCheck, Control)),
                          Tuple.Create("Примечание", CType(NoteBox, Control))}, okButton)
        AddHandler BankButton.Click, AddressOf OnBankClick
        AddHandler okButton.Click, AddressOf OnOkClick
        AddHandler StatusCombo.SelectedIndexChanged, Sub() StatusDateBox.Enabled = StatusCombo.SelectedIndex > 0
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim account = DebtorBankAccount
        BankBox.Text = account.BankName
        AccountBox.Text = account.AccountNumber
        ' FindIndex gives -1 when the stored purpose matches none of the three values, which
        ' leaves the combo empty; OK then keeps the account's purpose unchanged.
        PurposeCombo.SelectedIndex = Array.FindIndex(Purposes, Function(p) p.Key.ToString() = account.BankAccountPurpose)
        StatusCombo.SelectedItem = account.BankAccountStatus
        ' An account with no status, or an unknown one, shows the first item, Open.
        If StatusCombo.SelectedIndex < 0 Then StatusCombo.SelectedIndex = 0
        StatusDateBox.Text = account.StatusDate
        ' A status date applies only to Blocked or Closed (index above 0), so the box is disabled
        ' for Open.
        StatusDateBox.Enabled = StatusCombo.SelectedIndex > 0
        OpenDateBox.Text = account.OpenDate
        MainCheck.Checked = account.IsMain
        NoteBox.Text = account.Note
    End Sub

    Private Sub OnBankClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim bankId As Guid
        ' An empty or unparsable id leaves bankId at Guid.Empty, so the bridge opens a new bank
        ' card.
        Guid.TryParse(DebtorBankAccount.BankContactId, bankId)
        Dim bank = _bridge.OpenBankContactProps(bankId)
        If bank Is Nothing Then Return
        DebtorBankAccount.BankContactId = bank.ContactId.ToString()
        DebtorBankAccount.BankName = bank.Name
        BankBox.Text = bank.Name
    End Sub

    Private Shared Function DateText(ByVal box As MaskedTextBox) As String
        ' A partly typed date such as "12.05.____" counts as no date and is stored empty.
        Return If(box.MaskCompleted, box.Text, String.Empty)
    End Function

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs)
        If AccountBox.Text.Trim() = String.Empty Then
            Alert.Warning(Me, "Укажите номер счёта.")
            Return
        End If
        Dim account = DebtorBankAccount
        account.AccountNumber = AccountBox.Text.Trim()
        If PurposeCombo.SelectedIndex >= 0 Then account.BankAccountPurpose = Purposes(PurposeCombo.SelectedIndex).Key.ToString()
        account.BankAccountStatus = CStr(StatusCombo.SelectedItem)
        ' For Open, the status date is cleared even if the disabled box still holds text from an
        ' earlier status.
        account.StatusDate = If(StatusCombo.SelectedIndex > 0, DateText(StatusDateBox), String.Empty)
        account.OpenDate = DateText(OpenDateBox)
        account.IsMain = MainCheck.Checked
        account.Note = NoteBox.Text

        ' The row is matched by the text of its id. Deleted rows are skipped because reading their
        ' fields would throw. A new account with no id matches nothing, so a new row is made for
        ' this debtor.
        Dim row = _accounts.DeptorAccount.FirstOrDefault(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.deptor_account_id.ToString() = account.DebtorBankAccountId)
        If row Is Nothing Then
            row = DeptorAccountBO.NewDeptorAccountRow(_accounts)
            row.deptor_id = _debtorId
            _accounts.DeptorAccount.AddDeptorAccountRow(row)
        End If
        DebtorAccountHelper.FillDebtorAccountRow(account, row)
        ' A new debtor's card passes saveToDatabase False with no debtor id, so the row stays only
        ' in the set until the card stores the debtor.
        If _saveToDatabase OrElse _debtorId <> Guid.Empty Then DeptorAccountBO.Update(_accounts)
        ' Writing the row's id back lets a later edit of the same account find this row instead of
        ' adding a second one.
        account.DebtorBankAccountId = row.deptor_account_id.ToString()
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
