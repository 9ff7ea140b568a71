' Converts between a DeptorAccount row and DebtorBankAccount, whose fields are all text: dates as
' dd.MM.yyyy, the purpose as number text and the state as a single value built from two flags.
' GetDebtorBankAccount reads a row and looks up the bank's name from its contact.
' FillDebtorAccountRow writes the account back, and FillByDebtorAccounts uses it to add a list of
' accounts as new rows for one debtor. ConstructBankModel turns a bank contact row into BankInfo.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.Bank
Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Data.CS.Debtor.Model
''' <summary>Moves a debtor's account between its DeptorAccount row and DebtorBankAccount, and a bank contact into BankInfo.</summary>
Public NotInheritable Class DebtorAccountHelper

    Private Const DateFormat As String = "dd.MM.yyyy"

    Private Shared Function DateText(ByVal row As DataRow, ByVal column As String) As String
        If row.IsNull(column) Then Return String.Empty
        ' The format does not depend on the culture, so SetDate can parse the same text back
        ' unchanged.
        Return CDate(row(column)).ToString(DateFormat)
    End Function

    Private Shared Sub SetDate(ByVal row As DataRow, ByVal column As String, ByVal text As String)
        Dim value As Date
        ' Nothing, empty text, or any text not exactly in dd.MM.yyyy stores DBNull, so a bad date
        ' clears the column instead of failing.
        If Date.TryParseExact(If(text, String.Empty).Trim(), DateFormat, Nothing, Globalization.DateTimeStyles.None, value) Then
            row(column) = value
        Else
            row(column) = DBNull.Value
        End If
    End Sub

    ''' <summary>The account of the row (also of a row not added to its table), with its bank's name.</summary>
    Public Shared Function GetDebtorBankAccount(ByVal row As DeptorAccountDS.DeptorAccountRow) As DebtorBankAccount
        Dim account As New DebtorBankAccount With {
            .DebtorBankAccountId = DBCommon.StringDBValue(row, "deptor_account_id"),
            .BankContactId = DBCommon.StringDBValue(row, "account_contact_id"),
            .AccountNumber = DBCommon.StringDBValue(row, "account"),
            .BankAccountPurpose = If(row.Isaccount_typeNull(), "0", row.account_type.ToString()),
            .IsMain = Not row.Isis_activeNull() AndAlso row.is_active,
            .OpenDate = DateText(row, "open_date"),
            .Note = DBCommon.StringDBValue(row, "account_note"),
            .StartingBalance = If(row.IsNull("starting_balance"), String.Empty, CDec(row("starting_balance")).ToString("0.00"))}
        ' Closed wins when both flags are set, and the state date comes from the matching column;
        ' with neither flag, the status and date keep DebtorBankAccount's initial values.
        If Not row.Isis_closeNull() AndAlso row.is_close Then
            account.BankAccountStatus = DebtorBankAccountStatus.Closed
            account.StatusDate = DateText(row, "close_date")
        ElseIf Not row.Isis_blockedNull() AndAlso row.is_blocked Then
            account.BankAccountStatus = DebtorBankAccountStatus.Blocked
            account.StatusDate = DateText(row, "blocked_date")
        End If
        If Not row.Isaccount_contact_idNull() Then
            ' The bank's name is the contact's lastname; if no contact is found, BankName stays
            ' unset.
            Dim contacts = BO.ContactBO.GetById(row.account_contact_id, Nothing)
            If contacts.Contact.Count > 0 Then account.BankName = DBCommon.StringDBValue(contacts.Contact(0), "lastname")
        End If
        Return account
    End Function

    ''' <summary>Writes the account into the row: bank, number, purpose, state with its date, opening date, main flag and note.</summary>
    Public Shared Sub FillDebtorAccountRow(ByVal account As DebtorBankAccount, ByVal row As DeptorAccountDS.DeptorAccountRow)
        Dim bankId As Guid
        ' An empty or invalid bank id stores DBNull, so an account without a bank is allowed.
        If Guid.TryParse(account.BankContactId, bankId) Then row.account_contact_id = bankId Else row("account_contact_id") = DBNull.Value
        row.account = account.AccountNumber
        ' Val reads the leading number of the text: "2" gives 2, and empty or non-numeric text
        ' gives 0.
        row.account_type = CInt(Val(account.BankAccountPurpose))
        row.is_active = account.IsMain
        row.is_close = account.BankAccountStatus = DebtorBankAccountStatus.Closed
        row.is_blocked = account.BankAccountStatus = DebtorBankAccountStatus.Blocked
        ' With any other state both flags are False and Nothing is passed, so the unused date
        ' columns become DBNull; changing Closed to Open clears close_date.
        SetDate(row, "close_date", If(row.is_close, account.StatusDate, Nothing))
        SetDate(row, "blocked_date", If(row.is_blocked, account.StatusDate, Nothing))
        SetDate(row, "open_date", account.OpenDate)
        row.account_note = account.Note
    End Sub

    ''' <summary>Adds the accounts to the debtor's account set as new rows.</summary>
    Public Shared Sub FillByDebtorAccounts(ByVal accounts As DeptorAccountDS, ByVal debtorAccounts As IEnumerable(Of DebtorBankAccount), ByVal debtorId As Guid)
        For Each account As DebtorBankAccount In debtorAccounts
            Dim row = BO.DeptorAccountBO.NewDeptorAccountRow(accounts)
            row.deptor_id = debtorId
            FillDebtorAccountRow(account, row)
            accounts.DeptorAccount.AddDeptorAccountRow(row)
            ' The account takes the new row's id, so later edits find that row instead of adding
            ' another.
            account.DebtorBankAccountId = row.deptor_account_id.ToString()
        Next
    End Sub

    ''' <summary>The bank of a contact: its name (lastname), BIK, correspondent account and address.</summary>
    Public Shared Function ConstructBankModel(ByVal contact As ContactDS.ContactRow) As BankInfo
        Return New BankInfo With {
            .ContactId = contact.contact_id,
            .Name = DBCommon.StringDBValue(contact, "lastname"),
            .Bik = DBCommon.StringDBValue(contact, "bank_bik"),
            .CorrespondentAccount = DBCommon.StringDBValue(contact, "bank_korrschet"),
            .Address = StringUtils.GetFullAddress(DBCommon.StringDBValue(contact, "post_index"), DBCommon.StringDBValue(contact, "region1"), DBCommon.StringDBValue(contact, "city"), DBCommon.StringDBValue(contact, "a_address"))}
    End Function

End Class
End Namespace
