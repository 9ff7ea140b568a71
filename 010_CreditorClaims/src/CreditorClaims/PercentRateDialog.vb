Imports GALRIRIX.GARTARO.Common.Validation
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' Works out the percents of a claim on the percents of another (claim_ref_id): the sum of the claim
''' it refers to at the yearly rate for the days between two dates. Gives the sum (PercentSum), the rate as a
''' fraction (RateFraction) and the number of days (PeriodDays).
''' </summary>
Public Class PercentRateDialog
    Inherits Form

    Public PercentSum As Double
    Public RateFraction As Double
    Public PeriodDays As String

    Private ReadOnly _baseSum As Decimal
    Private ReadOnly _rate As New TextBox With {.Width = 80}
    Private ReadOnly _dateFrom As New MaskedTextBox With {.Mask = "00/00/0000", .Width = 90}
    Private ReadOnly _dateTo As New MaskedTextBox With {.Mask = "00/00/0000", .Width = 90}
    Private ReadOnly _tip As New ToolTip()

    Public Sub New(ByVal claimId As Guid, ByVal manprocId As Guid)
        Dim claim = CreditorClaimBO.GetById(claimId, Nothing, Nothing).CreditorClaim(0)
        Dim baseClaims As New CreditorRegistryDS()
        If Not claim.Isclaim_ref_idNull() Then
            ' The percents of co-creditors refer to their group; of one creditor, to the claim itself.
            If Not claim.Isclaim_group_idNull() Then
                baseClaims = CreditorClaimBO.GetByClaimGroupId(claim.claim_ref_id, Nothing)
            End If
            If baseClaims.CreditorClaim.Count = 0 Then CreditorClaimBO.GetById(claim.claim_ref_id, baseClaims, Nothing)
        End If
        _baseSum = baseClaims.CreditorClaim.Sum(Function(c) If(c.Isclaim_sumNull(), 0D, c.claim_sum))
        Dim startDate As Date = If(baseClaims.CreditorClaim.Count > 0 AndAlso Not baseClaims.CreditorClaim(0).Isdate_inNull(), baseClaims.CreditorClaim(0).date_in, Date.Today)
        _dateFrom.Text = startDate.ToString("dd.MM.yyyy")
        _dateTo.Text = If(claim.Isdate_inNull(), Date.Today, claim.date_in).ToString("dd.MM.yyyy")
        _rate.Text = If(claim.Isperc_rateNull(), "", (claim.perc_rate * 100).ToString("0.####"))

        Text = "Расчёт процентов"
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = "Сумма требования, руб.:", .AutoSize = True}) : layout.Controls.Add(New Label With {.Text = _baseSum.ToString("N2"), .AutoSize = True})
        layout.Controls.Add(New Label With {.Text = "Ставка, % годовых:", .AutoSize = True}) : layout.Controls.Add(_rate)
        layout.Controls.Add(New Label With {.Text = "С даты:", .AutoSize = True}) : layout.Controls.Add(_dateFrom)
        layout.Controls.Add(New Label With {.Text = "По дату:", .AutoSize = True}) : layout.Controls.Add(_dateTo)
        Dim ok As New Button With {.Text = "Рассчитать"}
        AddHandler ok.Click, AddressOf OnOkClick
        DialogLayout.Arrange(Me, layout, ok)
    End Sub

    ''' <summary>Sum × rate × days / 365, rounded to kopecks; the dialog stays open on a wrong rate or dates.</summary>
    Private Sub OnOkClick(sender As Object, e As EventArgs)
        Dim rate As Double
        Dim dateFrom, dateTo As Date
        If Not Double.TryParse(_rate.Text.Replace("%", "").Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), rate) OrElse rate < 0 Then
            _tip.Show("Введите ставку в процентах годовых", _rate, 2000)
            Return
        End If
        If Not ValidationContext.DateIsValid(_dateFrom, False) OrElse Not Date.TryParse(_dateFrom.Text, dateFrom) Then
            _tip.Show("Введите дату", _dateFrom, 2000)
            Return
        End If
        If Not ValidationContext.DateIsValid(_dateTo, False) OrElse Not Date.TryParse(_dateTo.Text, dateTo) OrElse dateTo < dateFrom Then
            _tip.Show("Введите дату не ранее начальной", _dateTo, 2000)
            Return
        End If
        Dim days As Integer = (dateTo - dateFrom).Days
        RateFraction = rate / 100
        PeriodDays = days.ToString()
        PercentSum = Math.Round(CDbl(_baseSum) * RateFraction * days / 365, 2)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
