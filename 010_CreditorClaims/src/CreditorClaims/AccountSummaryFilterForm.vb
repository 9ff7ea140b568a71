' Edits an AccountSummarySettings object in a filter dialog for the account summary. The
' constructor copies the settings into checkboxes, date boxes and radio buttons through
' LoadFromFilter, and CheckedChanged handlers keep dependent controls enabled and consistent while
' the user edits. On OK, IsValidationOk checks the date range and marks bad boxes in color, then
' SaveFilter writes the controls back into the held settings object, which the caller reads
' through FilterSettings. A change to the first-50-rows box is remembered in _showFirst50Rows and
' reported as an analytics action on a confirmed OK.
Imports GARTARO.Domain

Namespace CreditorClaims
Public Class AccountSummaryFilterForm

    ''' <summary>
    ''' Background colors used by IsValidationOk to mark date boxes as invalid or valid again.
    ''' </summary>
    Private ReadOnly BadValueColor As Color
    Private ReadOnly GoodValueColor As Color
#Region "  PUBLIC CONSTRUCTORS"
    Public Sub New(ByVal settings As AccountSummarySettings)
        InitializeComponent()
        _filterSettings = settings
        LoadFromFilter()
        BadValueColor = GALRIRIX.Common.ValidationContext.GetBadValueColor()
        ' Captures the date box's background before any validation has recolored it, so it can
        ' later restore the untouched look.
        GoodValueColor = mtbDateBegin.BackColor
    End Sub

#End Region

    ''' <summary>
    ''' Stays Nothing until cbShowFirst50Rows raises CheckedChanged, which includes LoadFromFilter
    ''' changing the box during construction; SendAnalytics relies on it having a value.
    ''' </summary>
    Private _showFirst50Rows As Boolean?
    Private _filterSettings As AccountSummarySettings

    Public ReadOnly Property FilterSettings() As AccountSummarySettings
        Get
            Return _filterSettings
        End Get
    End Property

    Private Sub LoadFromFilter()

        Me.SuspendLayout()

        Me.cbShowForAllTime.Checked = _filterSettings.ShowForAllTime

        If _filterSettings.DateBegin.HasValue Then
            ' A missing DateBegin leaves the masked box empty, which IsValidationOk treats as an
            ' open start; DateEnd always has a value and is always shown.
            Me.mtbDateBegin.Text = _filterSettings.DateBegin.Value.Date.ToString("dd.MM.yyyy")
        End If
        Me.mtbDateEnd.Text = _filterSettings.DateEnd.Date.ToString("dd.MM.yyyy")

        Me.cbShowDebtorAccountTransactions.Checked = _filterSettings.ShowDebtorAccountGroup
        Me.cbShowManagerAccountTransactions.Checked = _filterSettings.ShowManagerAccountGroup
        Me.cbShowDepositAccountTransactions.Checked = _filterSettings.ShowDepositAccountGroup
        Me.cbShowPledgeAccountTransactions.Checked = _filterSettings.ShowPledgeAccountGroup

        Me.cbShowIncomes.Checked = _filterSettings.ShowIncomes
        Me.cbShowOutcomes.Checked = _filterSettings.ShowOutcomes
        Me.cbShowUnacceptedOutcomes.Checked = _filterSettings.ShowUnacceptedOutcomes
        Me.cbShowFirst50Rows.Checked = _filterSettings.ShowFirst50Rows

        ' The handlers are called directly so the enabled state is applied even if setting Checked
        ' raised no event because the button was already in that state.
        If _filterSettings.UseShowAllSettings Then
            Me.radShowAll.Checked = True
            radShowAll_CheckedChanged(Me, EventArgs.Empty)
        Else
            Me.radSettings.Checked = True
            radSettings_CheckedChanged(Me, EventArgs.Empty)
        End If
        ' Recomputed after the radio handlers because setting cbShowForAllTime earlier ran its
        ' handler, which ignores the radio mode.
        Me.mtbDateBegin.Enabled = Not Me.cbShowForAllTime.Checked AndAlso Me.radSettings.Checked
        Me.mtbDateEnd.Enabled = Not Me.cbShowForAllTime.Checked AndAlso Me.radSettings.Checked
        Me.datePickerBegin.Enabled = Not Me.cbShowForAllTime.Checked AndAlso Me.radSettings.Checked
        Me.datePickerEnd.Enabled = Not Me.cbShowForAllTime.Checked AndAlso Me.radSettings.Checked
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Returns False and colors the offending boxes when dates are required and wrong; with "all
    ''' time" checked nothing is checked and the colors are left as they are.
    ''' </summary>
    Private Function IsValidationOk() As Boolean

        Dim res As Boolean = True

        If Not Me.cbShowForAllTime.Checked Then

            Dim isDateBeginValid As Boolean = GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateBegin, False)
            Dim isDateEndValid As Boolean = GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateEnd, False)
            ' This is the Text of an empty date mask: an empty begin date is allowed, so only the
            ' end date is checked and the begin box keeps its color.
            If Me.mtbDateBegin.Text = "  .  ." Then
                If isDateEndValid Then
                    Me.mtbDateEnd.BackColor = GoodValueColor
                Else
                    Me.mtbDateEnd.BackColor = BadValueColor
                    res = False
                End If
            Else
                If isDateBeginValid Then
                    Me.mtbDateBegin.BackColor = GoodValueColor
                Else
                    Me.mtbDateBegin.BackColor = BadValueColor
                    res = False
                End If
                If isDateEndValid Then
                    Me.mtbDateEnd.BackColor = GoodValueColor
                Else
                    Me.mtbDateEnd.BackColor = BadValueColor
                    res = False
                End If
                ' Compared only when both parse, so a begin date later than the end date turns
                ' both boxes bad even though each is a valid date alone.
                If isDateBeginValid Then
                    If isDateEndValid Then
                        Dim dateBegin As Date = Date.Parse(mtbDateBegin.Text)
                        Dim dateEnd As Date = Date.Parse(mtbDateEnd.Text)

                        If dateBegin > dateEnd Then
                            mtbDateBegin.BackColor = BadValueColor
                            mtbDateEnd.BackColor = BadValueColor
                            res = False
                        End If
                    End If
                End If
            End If

        End If

        Return res

    End Function

    ''' <summary>
    ''' Writes every control back into _filterSettings; dates are read only in Settings mode and
    ''' only when not all time, so they are never parsed from disabled boxes.
    ''' </summary>
    Private Sub SaveFilter()
        _filterSettings.ShowDebtorAccountGroup = Me.cbShowDebtorAccountTransactions.Checked
        _filterSettings.ShowManagerAccountGroup = Me.cbShowManagerAccountTransactions.Checked
        _filterSettings.ShowDepositAccountGroup = Me.cbShowDepositAccountTransactions.Checked
        _filterSettings.ShowPledgeAccountGroup = Me.cbShowPledgeAccountTransactions.Checked
        _filterSettings.ShowIncomes = Me.cbShowIncomes.Checked
        _filterSettings.ShowOutcomes = Me.cbShowOutcomes.Checked
        _filterSettings.ShowUnacceptedOutcomes = Me.cbShowUnacceptedOutcomes.Checked
        ' These two flags are forced on each save, since the form has no control for them.
        _filterSettings.ShowPaymentsWithoutBankCommision = True
        _filterSettings.ShowOutcomesOnBankCommision = True
        _filterSettings.ShowFirst50Rows = Me.cbShowFirst50Rows.Checked
        _filterSettings.ShowForAllTime = Me.cbShowForAllTime.Checked
        _filterSettings.UseShowAllSettings = Me.radShowAll.Checked

        If Not _filterSettings.UseShowAllSettings Then

            If Not _filterSettings.ShowForAllTime Then

                If GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateBegin, False) Then
                    _filterSettings.DateBegin = Date.Parse(Me.mtbDateBegin.Text).Date
                Else
                    ' An unparsable or empty begin date becomes an open start, matching the empty
                    ' case accepted by IsValidationOk.
                    _filterSettings.DateBegin = Nothing
                End If
                ' Parsed without a check because btnOk_Click calls this only after IsValidationOk
                ' has accepted the end date.
                _filterSettings.DateEnd = Date.Parse(Me.mtbDateEnd.Text).Date

            Else

                ' All time clears only the start date; DateEnd keeps its earlier value.
                _filterSettings.DateBegin = Nothing

            End If

        Else
            ' Show-all mode implies all time and leaves both stored dates untouched.
            _filterSettings.ShowForAllTime = True
        End If
    End Sub

    ''' <summary>
    ''' Reacts only to the checkbox; the radio mode is taken into account by OnShowSettingsChanged
    ''' and by LoadFromFilter.
    ''' </summary>
    Private Sub cbShowForAllTime_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowForAllTime.CheckedChanged
        Me.datePickerBegin.Enabled = Not Me.cbShowForAllTime.Checked
        Me.datePickerEnd.Enabled = Not Me.cbShowForAllTime.Checked
        Me.mtbDateBegin.Enabled = Not Me.cbShowForAllTime.Checked
        Me.mtbDateEnd.Enabled = Not Me.cbShowForAllTime.Checked
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        If IsValidationOk() Then
            ' Reports only when the first-50-rows box was toggled at some point and the user
            ' confirms in Settings mode.
            If _showFirst50Rows.HasValue AndAlso Not Me.radShowAll.Checked Then
                SendAnalytics()
            End If
            ' Saved before DialogResult is set, so the caller sees the new values as soon as the
            ' dialog returns OK; on failed validation the form stays open with the bad boxes
            ' colored.
            SaveFilter()
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Picks the event label from the last checked state of the first-50-rows box and sends it
    ''' through the shared analytics instance.
    ''' </summary>
    Private Sub SendAnalytics()

        Dim gaLabel As String = String.Empty
        If _showFirst50Rows.Value Then
            gaLabel = "Последние 50 записей поставить галку"
        Else
            gaLabel = "Последние 50 записей снять галку"
        End If
        GALRIRIX.GARTARO.Analytics.GoogleAnalytics.Instance().SendAction(
            "Денежные операции",
            "Показывать последние 50 записей",
            gaLabel)
    End Sub

    ''' <summary>
    ''' Together with the next handler this keeps the rule that unaccepted outcomes can be shown
    ''' only when outcomes are shown; each handler changes the other box only when the rule is
    ''' broken, so they do not loop.
    ''' </summary>
    Private Sub cbShowOutcomes_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowOutcomes.CheckedChanged
        If Not Me.cbShowOutcomes.Checked Then
            Me.cbShowUnacceptedOutcomes.Checked = False
        End If
    End Sub

    Private Sub cbShowUnacceptedOutcomes_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowUnacceptedOutcomes.CheckedChanged
        If Me.cbShowUnacceptedOutcomes.Checked Then
            If Not Me.cbShowOutcomes.Checked Then
                Me.cbShowOutcomes.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records the latest state for SendAnalytics; HasValue marks that the box changed at least
    ''' once.
    ''' </summary>
    Private Sub cbShowFirst50Rows_CheckedChanged(sender As Object, e As EventArgs) Handles cbShowFirst50Rows.CheckedChanged
        _showFirst50Rows = Me.cbShowFirst50Rows.Checked
    End Sub

    ''' <summary>
    ''' Each radio handler passes a fixed value for its own button instead of reading its Checked
    ''' state, so whichever handler runs last decides which controls are enabled.
    ''' </summary>
    Private Sub radSettings_CheckedChanged(sender As Object, e As EventArgs) Handles radSettings.CheckedChanged
        Dim radSettingsChecked = True

        OnShowSettingsChanged(radSettingsChecked)
    End Sub

    Private Sub radShowAll_CheckedChanged(sender As Object, e As EventArgs) Handles radShowAll.CheckedChanged
        Dim radShowAllChecked = False

        OnShowSettingsChanged(radShowAllChecked)
    End Sub
    ''' <summary>
    ''' In show-all mode every filter control is disabled; the date boxes and pickers are enabled
    ''' only in Settings mode when "all time" is off.
    ''' </summary>
    Private Sub OnShowSettingsChanged(showSettings As Boolean)
        Me.cbShowFirst50Rows.Enabled = showSettings

        Me.mtbDateBegin.Enabled = showSettings AndAlso Not Me.cbShowForAllTime.Checked
        Me.datePickerBegin.Enabled = showSettings AndAlso Not Me.cbShowForAllTime.Checked
        Me.mtbDateEnd.Enabled = showSettings AndAlso Not Me.cbShowForAllTime.Checked
        Me.datePickerEnd.Enabled = showSettings AndAlso Not Me.cbShowForAllTime.Checked
        Me.cbShowForAllTime.Enabled = showSettings

        Me.pnlShowPayments.Enabled = showSettings
        Me.pnlShowAccountGroups.Enabled = showSettings
    End Sub
    ''' <summary>
    ''' True only when every group and payment box is checked, "all time" is checked and the
    ''' first-50-rows box is not, meaning the settings would show everything.
    ''' </summary>
    Private Function IsShowAllSettings() As Boolean
        If Me.cbShowFirst50Rows.Checked Then Return False
        If Not Me.cbShowForAllTime.Checked Then Return False
        If Not Me.cbShowIncomes.Checked Then Return False
        If Not Me.cbShowOutcomes.Checked Then Return False
        If Not Me.cbShowUnacceptedOutcomes.Checked Then Return False
        If Not Me.cbShowManagerAccountTransactions.Checked Then Return False
        If Not Me.cbShowDebtorAccountTransactions.Checked Then Return False
        If Not Me.cbShowDepositAccountTransactions.Checked Then Return False
        If Not Me.cbShowPledgeAccountTransactions.Checked Then Return False

        Return True
    End Function
End Class
End Namespace
