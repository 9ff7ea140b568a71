' Shows an extension's two dates in pickers and writes them back only when the dialog closes with
' OK. The constructor copies ProcedureContinueInfo into the pickers. The OK button closes the form
' through its DialogResult. OnFormClosed then stores the picked dates, with the time of day
' dropped, into CurrentProcedureContinueInfo. Closing any other way leaves that object as it was.
Imports GALRIRIX.GARTARO.Domain.Procedures

Namespace CreditorClaims
''' <summary>
''' Edits one extension of a procedure: the date it is extended to and, when ticked, the date of
''' the court document. On OK CurrentProcedureContinueInfo holds the values entered.
''' </summary>
Public Class ProcedureContinueInfoDialog
    Inherits Form

    Private ReadOnly _continueDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Location = New Point(200, 12), .Width = 120}
    Private ReadOnly _courtDocDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .ShowCheckBox = True, .Location = New Point(200, 42), .Width = 120}

    Public Property CurrentProcedureContinueInfo As ProcedureContinueInfo

    Public Sub New(info As ProcedureContinueInfo)
        CurrentProcedureContinueInfo = info
        _continueDate.Value = info.ProcedureContinueDate
        ' The checkbox stands for whether a court document date is known. The picker's value is
        ' set only when there is one, so an unchecked picker keeps its own default.
        _courtDocDate.Checked = info.CourtDocDate.HasValue
        If info.CourtDocDate.HasValue Then _courtDocDate.Value = info.CourtDocDate.Value
        ' There is no click handler: the DialogResult alone closes the form, and nothing is
        ' checked before the values are stored.
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(164, 80)}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(245, 80)}
        Controls.AddRange(New Control() {New Label() With {.Text = "Продлена до:", .Location = New Point(12, 15), .AutoSize = True}, _continueDate,
                                         New Label() With {.Text = "Дата судебного акта:", .Location = New Point(12, 45), .AutoSize = True}, _courtDocDate, btnOk, btnCancel})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = "Продление процедуры"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(334, 115)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            CurrentProcedureContinueInfo.ProcedureContinueDate = _continueDate.Value.Date
            ' An unchecked picker stores Nothing, whatever date it shows.
            CurrentProcedureContinueInfo.CourtDocDate = If(_courtDocDate.Checked, _courtDocDate.Value.Date, CType(Nothing, Date?))
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
