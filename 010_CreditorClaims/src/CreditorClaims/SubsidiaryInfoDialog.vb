' Copies the fields of the given SubsidiaryInfo into the controls in the constructor and writes
' them back only in OnOk, so Cancel or closing the window leaves the record as it was. A date
' picker's check box stands for whether the date is set, and a blank amount stands for no amount.
' The caller reads the results from the same object it passed in.
Imports GALRIRIX.GARTARO.Model.Procedures

Namespace CreditorClaims
''' <summary>
''' Edits one subsidiary liability record: the controlling person, the dates of the claim and of
''' the court act, the amount claimed and the result. The applicant is the manager (managerName).
''' OK writes the fields back into the given record; in view mode OK is off.
''' </summary>
Public Class SubsidiaryInfoDialog
    Inherits Form

    ''' <summary>
    ''' The caller's record, which is edited in place, so after DialogResult.OK the caller's object
    ''' already holds the new values.
    ''' </summary>
    Private ReadOnly _subsidiary As SubsidiaryInfo
    Private ReadOnly txtPerson As New TextBox() With {.Location = New Point(160, 36), .Width = 300}
    ''' <summary>
    ''' ShowCheckBox lets the picker show "no date": an unchecked picker becomes Nothing in OnOk.
    ''' </summary>
    Private ReadOnly dtpClaim As New DateTimePicker() With {.Location = New Point(160, 64), .Width = 140, .Format = DateTimePickerFormat.Short, .ShowCheckBox = True}
    Private ReadOnly txtAmount As New TextBox() With {.Location = New Point(160, 92), .Width = 140}
    Private ReadOnly dtpAct As New DateTimePicker() With {.Location = New Point(160, 120), .Width = 140, .Format = DateTimePickerFormat.Short, .ShowCheckBox = True}
    Private ReadOnly txtResult As New TextBox() With {.Location = New Point(160, 148), .Width = 300}

    Public Sub New(isNew As Boolean, managerName As String, isViewMode As Boolean, subsidiary As SubsidiaryInfo)
        _subsidiary = subsidiary
        txtPerson.Text = subsidiary.КонтролирующееЛицо
        SetDate(dtpClaim, subsidiary.ДатаЗаявления)
        ' The "0.00" format turns 1500 into 1500.00 with the current culture's decimal separator,
        ' which is the same culture Decimal.TryParse uses in OnOk.
        If subsidiary.СуммаТребования.HasValue Then txtAmount.Text = subsidiary.СуммаТребования.Value.ToString("0.00")
        SetDate(dtpAct, subsidiary.ДатаСудебногоАкта)
        txtResult.Text = subsidiary.Результат
        Controls.Add(New Label() With {.AutoSize = True, .Location = New Point(12, 12), .Text = "Заявитель: " & managerName})
        Dim captions = {"Контролирующее лицо", "Дата заявления", "Сумма требования", "Дата судебного акта", "Результат"}
        For i = 0 To captions.Length - 1
            ' Rows are 28 pixels apart, so caption i sits 3 pixels below its control at 36 + 28·i;
            ' for example, i = 2 gives 95 beside txtAmount at 92. The captions must stay in the
            ' same order as the controls.
            Controls.Add(New Label() With {.AutoSize = True, .Location = New Point(12, 39 + 28 * i), .Text = captions(i)})
        Next
        ' OnOk is attached only to this button, so in view mode the dialog cannot write to the
        ' record.
        Dim btnOk As New Button() With {.Text = "OK", .Location = New Point(304, 184), .Enabled = Not isViewMode}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(385, 184)}
        AddHandler btnOk.Click, AddressOf OnOk
        Controls.AddRange(New Control() {txtPerson, dtpClaim, txtAmount, dtpAct, txtResult, btnOk, btnCancel})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = If(isNew, "Новая запись о субсидиарной ответственности", "Субсидиарная ответственность")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(472, 220)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Shared Sub SetDate(picker As DateTimePicker, value As Date?)
        ' For Nothing the picker keeps its default value but is unchecked, and OnOk then stores
        ' Nothing.
        picker.Checked = value.HasValue
        If value.HasValue Then picker.Value = value.Value
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        Dim amount As Decimal
        ' A blank amount is allowed and means no amount. Text that is not blank and does not parse
        ' returns here before any field is written, so the record stays entirely unchanged.
        If txtAmount.Text.Trim() <> String.Empty AndAlso Not Decimal.TryParse(txtAmount.Text, amount) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Введите сумму требования числом.")
            Return
        End If
        _subsidiary.КонтролирующееЛицо = txtPerson.Text
        ' .Date drops the time of day that the picker's Value carries.
        _subsidiary.ДатаЗаявления = If(dtpClaim.Checked, dtpClaim.Value.Date, CType(Nothing, Date?))
        ' amount is read only when the text is not blank, and by then TryParse has succeeded.
        _subsidiary.СуммаТребования = If(txtAmount.Text.Trim() = String.Empty, CType(Nothing, Decimal?), amount)
        _subsidiary.ДатаСудебногоАкта = If(dtpAct.Checked, dtpAct.Value.Date, CType(Nothing, Date?))
        _subsidiary.Результат = txtResult.Text
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
