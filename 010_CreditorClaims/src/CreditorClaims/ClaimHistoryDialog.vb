' Edits or adds one repayment line of a creditor's claim in a dialog and stores it. The
' constructor loads the claim into a private data set, together with the history lines of that
' claim and of the other claims in its co-creditors' group. It then either finds the line by its
' id or adds a new one prefilled from the claim. OK validates the date and the sum, computes the
' remaining sum and saves the data set. For a new line it can also add an unsaved expense row to
' the shared account data.
Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' A repayment of a creditor's claim (a line of its history): date, sum and note. A new repayment
''' may also put an expense of its sum into accountData, which the claim form then books and links.
''' </summary>
Public Class ClaimHistoryDialog
    Inherits Form

    Private ReadOnly _data As New CreditorRegistryDS()
    Private ReadOnly _row As CreditorRegistryDS.CreditorClaimHistoryRow
    Private ReadOnly _claim As CreditorRegistryDS.CreditorClaimRow
    Private ReadOnly _accountData As AccountDS
    Private ReadOnly _isNew As Boolean
    Private ReadOnly _datePaid As New MaskedTextBox With {.Mask = "00/00/0000", .Width = 90}
    Private ReadOnly _sumPaid As New TextBox With {.Width = 120}
    Private ReadOnly _note As New TextBox With {.Multiline = True, .Width = 300, .Height = 60}
    Private ReadOnly _createExpense As New CheckBox With {.Text = "Создать запись о расходе", .AutoSize = True}
    Private ReadOnly _tip As New ToolTip()

    ''' <summary>The repayment line: the edited one, or the one this dialog added.</summary>
    Public ReadOnly Property HistoryId As Guid
        Get
            Return _row.hist_id
        End Get
    End Property

    ''' <param name="historyId">The line to edit; Guid.Empty adds a repayment to claimId.</param>
    ''' <param name="claimGroupId">The group of co-creditors' claims the line may belong to.</param>
    Public Sub New(ByVal historyId As Guid, ByVal claimId As Guid, ByVal totals As RegistryTotalsCalculator, ByVal accountData As AccountDS, ByVal manprocId As Guid, ByVal claimGroupId As Guid)
        _accountData = accountData
        CreditorClaimBO.GetById(claimId, _data, Nothing)
        _claim = _data.CreditorClaim(0)
        ' The lines of the group's other claims are loaded as well, so historyId can name a line
        ' of any claim in the group.
        CreditorClaimHistoryBO.GetListByClaimID(claimId, DateTime.MaxValue, _data, Nothing)
        If claimGroupId <> Guid.Empty Then
            For Each groupClaim As CreditorRegistryDS.CreditorClaimRow In CreditorClaimBO.GetByClaimGroupId(claimGroupId, Nothing).CreditorClaim
                If groupClaim.claim_id <> claimId Then CreditorClaimHistoryBO.GetListByClaimID(groupClaim.claim_id, DateTime.MaxValue, _data, Nothing)
            Next
        End If
        _row = _data.CreditorClaimHistory.FindByhist_id(historyId)
        ' Any id that is not among the loaded lines, Guid.Empty included, leads to a new line.
        _isNew = _row Is Nothing
        If _isNew Then
            _row = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(_data)
            _row.claim_id = claimId
            _row.manproc_id = manprocId
            ' A new line copies the claim's number_line and date_in when they are set, and it is
            ' dated today.
            If Not _claim.Isnumber_lineNull() Then _row.number_line = _claim.number_line
            If Not _claim.Isdate_inNull() Then _row.date_in = _claim.date_in
            _row.date_paid = Date.Today
            _data.CreditorClaimHistory.AddCreditorClaimHistoryRow(_row)
        End If
        _datePaid.Text = _row.date_paid.ToString("dd.MM.yyyy")
        _sumPaid.Text = If(_row.Issum_paidNull(), "", _row.sum_paid.ToString("0.00"))
        _note.Text = If(_row.IsnoteNull(), "", _row.note)
        ' Only a new repayment can create an expense.
        _createExpense.Visible = _isNew

        Text = If(_isNew, "Новое погашение требования", "Погашение требования")
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = "Дата погашения:", .AutoSize = True}) : layout.Controls.Add(_datePaid)
        layout.Controls.Add(New Label With {.Text = "Сумма погашения, руб.:", .AutoSize = True}) : layout.Controls.Add(_sumPaid)
        layout.Controls.Add(New Label With {.Text = "Примечание:", .AutoSize = True}) : layout.Controls.Add(_note)
        layout.Controls.Add(New Label()) : layout.Controls.Add(_createExpense)
        Dim ok As New Button With {.Text = "OK"}
        AddHandler ok.Click, AddressOf OnOkClick
        DialogLayout.Arrange(Me, layout, ok)
    End Sub

    ''' <summary>Stores the line with the rest of the claim after it; the dialog stays open on a wrong date or sum.</summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs)
        Dim datePaid As Date
        Dim sumPaid As Decimal
        If Not ValidationContext.DateIsValid(_datePaid, False) OrElse Not Date.TryParse(_datePaid.Text, datePaid) Then
            _tip.Show("Введите дату погашения", _datePaid, 2000)
            Return
        End If
        ' Spaces are dropped and a dot becomes the current culture's decimal separator, so "1
        ' 234.50" parses as 1234.50 under a comma culture. Zero and negative sums are refused.
        If Not Decimal.TryParse(_sumPaid.Text.Replace(" ", "").Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), sumPaid) OrElse sumPaid <= 0 Then
            _tip.Show("Введите сумму погашения больше нуля", _sumPaid, 2000)
            Return
        End If
        Try
            _row.date_paid = datePaid
            _row.sum_paid = sumPaid
            _row.note = _note.Text
            Dim claimSum As Decimal = If(_claim.Isclaim_sumNull(), 0D, _claim.claim_sum)
            ' The rest is the claim sum, less what GetSumPaid reports for the claim up to datePaid
            ' for this line, less this payment. A claim of 1000 with 300 reported and 200 paid
            ' leaves 500. A claim without a sum counts as 0.
            _row.sum_rest = claimSum - CreditorClaimHistoryBO.GetSumPaid(_row.claim_id, datePaid, _row.hist_id, False) - sumPaid
            CreditorClaimHistoryBO.Update(_data)
            ' The expense row is added to the caller's account data only after the history is
            ' saved, and it is not stored here.
            If _isNew AndAlso _createExpense.Checked Then
                Dim expense = AccountTransactionBO.NewAccountTransactionRow(_accountData)
                expense.transaction_date = datePaid
                expense.payment_date = datePaid
                ' An expense is negative, so a repayment of 200 books -200.
                expense.amount = -sumPaid
                expense.notes = _note.Text
                expense.cur_claim_id = _row.claim_id
                _accountData.AccountTransaction.AddAccountTransactionRow(expense)
            End If
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ' On an error DialogResult stays unset, so the dialog remains open.
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
