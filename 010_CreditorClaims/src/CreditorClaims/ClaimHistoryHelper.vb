Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The repayments (history lines) of a current claim as its form keeps them in memory: their sums
''' and dates, the changes a linked expense brings to them, and the dialog of one repayment.
''' </summary>
Public NotInheritable Class ClaimHistoryHelper

    Private Sub New()
    End Sub

    Private Shared Function LiveRows(ByVal ds As CreditorRegistryDS) As IEnumerable(Of CreditorRegistryDS.CreditorClaimHistoryRow)
        Return ds.CreditorClaimHistory.Where(Function(row) row.RowState <> DataRowState.Deleted)
    End Function

    ''' <summary>The sum of the claim's repayments.</summary>
    Public Shared Function GetPaidSum(ByVal ds As CreditorRegistryDS) As Decimal
        Return LiveRows(ds).Where(Function(row) Not row.Issum_paidNull()).Sum(Function(row) row.sum_paid)
    End Function

    Private Shared Function PaidDates(ByVal ds As CreditorRegistryDS) As List(Of Date)
        Return LiveRows(ds).Where(Function(row) Not row.Isdate_paidNull()).Select(Function(row) row.date_paid).ToList()
    End Function

    ''' <summary>The date of the claim's last repayment; none without repayments.</summary>
    Public Shared Function GetLastPaidDate(ByVal ds As CreditorRegistryDS) As Date?
        Dim dates = PaidDates(ds)
        If dates.Count = 0 Then Return Nothing
        Return dates.Max()
    End Function

    ''' <summary>The date of the claim's earliest repayment; none without repayments.</summary>
    Public Shared Function GetMinDatePaid(ByVal ds As CreditorRegistryDS) As Date?
        Dim dates = PaidDates(ds)
        If dates.Count = 0 Then Return Nothing
        Return dates.Min()
    End Function

    ''' <summary>What the repayment takes over from its linked expense (SyncHistoryWithTransaction); empty when nothing.</summary>
    Public Shared Function DescribeHistoryDifference(ByVal histRow As CreditorRegistryDS.CreditorClaimHistoryRow, ByVal transaction As AccountDS.AccountTransactionRow) As String
        If histRow Is Nothing Then Return String.Empty
        Dim result As New Text.StringBuilder()
        If histRow.Issum_paidNull() OrElse Math.Abs(transaction.amount) <> histRow.sum_paid Then result.AppendFormat("сумма погашения {0:#,0.00} руб.", Math.Abs(transaction.amount))
        If histRow.Isdate_paidNull() OrElse transaction.payment_date <> histRow.date_paid Then
            If result.Length > 0 Then result.Append(", ")
            result.AppendFormat("дата погашения {0}", transaction.payment_date.ToShortDateString())
        End If
        Return result.ToString()
    End Function

    ''' <summary>The repayment takes the sum (without its sign) and the payment date of its linked expense.</summary>
    Public Shared Sub SyncHistoryWithTransaction(ByVal histRow As CreditorRegistryDS.CreditorClaimHistoryRow, ByVal transaction As AccountDS.AccountTransactionRow)
        If histRow Is Nothing Then Return
        histRow.sum_paid = Math.Abs(transaction.amount)
        histRow.date_paid = transaction.payment_date
    End Sub

    ''' <summary>What differs in a repayment from its stored version: the sum and the date; empty when nothing.</summary>
    Public Shared Function DescribeHistoryChanges(ByVal histRow As CreditorRegistryDS.CreditorClaimHistoryRow, ByVal storedRow As CreditorRegistryDS.CreditorClaimHistoryRow) As String
        Dim result As New Text.StringBuilder()
        If histRow.sum_paid <> storedRow.sum_paid Then result.AppendFormat("сумма погашения {0:#,0.00} руб.", histRow.sum_paid)
        If histRow.date_paid <> storedRow.date_paid Then
            If result.Length > 0 Then result.Append(", ")
            result.AppendFormat("дата погашения {0}", histRow.date_paid.ToShortDateString())
        End If
        Return result.ToString()
    End Function

    ''' <summary>
    ''' The dialog of a repayment of the claim in ds (its first claim): histId names the line to
    ''' change, Nothing adds one. The line is changed in ds only; Nothing when the dialog is cancelled.
    ''' A new repayment may ask for its expense (NeedAddOutcome).
    ''' </summary>
    Public Shared Function ShowHistoryDialog(ByVal ds As CreditorRegistryDS, ByVal manProcId As Guid, ByVal histId As Guid?, ByVal owner As IWin32Window) As ClaimHistoryState
        Dim claim = ds.CreditorClaim(0)
        Dim row As CreditorRegistryDS.CreditorClaimHistoryRow = If(histId.HasValue, ds.CreditorClaimHistory.FindByhist_id(histId.Value), Nothing)
        Dim isNew As Boolean = row Is Nothing
        Dim datePaid As New MaskedTextBox With {.Mask = "00/00/0000", .Width = 90, .Text = If(isNew OrElse row.Isdate_paidNull(), Date.Today, row.date_paid).ToString("dd.MM.yyyy")}
        Dim sumPaid As New TextBox With {.Width = 120, .Text = If(isNew OrElse row.Issum_paidNull(), "", row.sum_paid.ToString("0.00"))}
        Dim addOutcome As New CheckBox With {.Text = "Создать связанный расход", .AutoSize = True, .Visible = isNew}
        Using dialog As New Form With {.Text = "Погашение текущего требования"}
            Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
            layout.Controls.Add(New Label With {.Text = "Дата погашения:", .AutoSize = True}) : layout.Controls.Add(datePaid)
            layout.Controls.Add(New Label With {.Text = "Сумма погашения, руб.:", .AutoSize = True}) : layout.Controls.Add(sumPaid)
            layout.Controls.Add(New Label()) : layout.Controls.Add(addOutcome)
            Dim ok As New Button With {.Text = "OK"}
            Dim paidDate As Date
            Dim paidSum As Decimal
            AddHandler ok.Click, Sub()
                                     ' The dialog stays open until the date and a positive sum are given.
                                     If ValidationContext.DateIsValid(datePaid, False) AndAlso Date.TryParse(datePaid.Text, paidDate) AndAlso
                                        Decimal.TryParse(sumPaid.Text.Replace(" ", "").Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), paidSum) AndAlso paidSum > 0 Then
                                         dialog.DialogResult = DialogResult.OK
                                     End If
                                 End Sub
            DialogLayout.Arrange(dialog, layout, ok)
            If dialog.ShowDialog(owner) <> DialogResult.OK Then Return Nothing

            If isNew Then
                row = ds.CreditorClaimHistory.NewCreditorClaimHistoryRow()
                row.hist_id = Guid.NewGuid()
                row.root_id = row.hist_id
                row.claim_id = claim.claim_id
                row.manproc_id = manProcId
                ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(row)
            End If
            row.date_paid = paidDate
            row.sum_paid = paidSum
            row.sum_rest = If(claim.Isclaim_sumNull(), 0D, claim.claim_sum) - GetPaidSum(ds)
            Return New ClaimHistoryState With {.HistRow = row, .NeedAddOutcome = isNew AndAlso addOutcome.Checked}
        End Using
    End Function

End Class
End Namespace
