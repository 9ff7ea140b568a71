' Builds a fixed-size dialog entirely in code: a label with the case and act date, a masked date
' box prefilled with the passed date, and OK and Cancel buttons. OK goes through OnOk, which
' blocks closing only when a date is required and the box does not hold a valid one. The entered
' text stays in txtDate, which is Friend so code in the same assembly can read it.
Namespace CreditorClaims
''' <summary>
''' Asks for the date the court accepted the bankruptcy petition (txtDate, dd.MM.yyyy), showing
''' the case and the date of the act that began the procedure. With isDeclarationDateNotEmpty OK
''' needs a valid date.
''' </summary>
Public Class DeclarationDateDialog
    Inherits Form

    Friend ReadOnly txtDate As New MaskedTextBox() With {.Mask = "00/00/0000", .Location = New Point(12, 60), .Width = 100}
    Private ReadOnly _isDeclarationDateNotEmpty As Boolean

    Public Sub New(caseNumber As String, acceptDate As String, declarationDate As String, isDeclarationDateNotEmpty As Boolean)
        _isDeclarationDateNotEmpty = isDeclarationDateNotEmpty
        txtDate.Text = declarationDate
        Dim info As New Label() With {.AutoSize = True, .Location = New Point(12, 12),
            .Text = String.Format("Дело № {0}, судебный акт от {1}.{2}Укажите дату принятия заявления о признании должника банкротом:", caseNumber, acceptDate, Environment.NewLine)}
        Dim btnOk As New Button() With {.Text = "OK", .Location = New Point(200, 96)}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel, .Location = New Point(281, 96)}
        AddHandler btnOk.Click, AddressOf OnOk
        Controls.AddRange(New Control() {info, txtDate, btnOk, btnCancel})
        AcceptButton = btnOk
        ' Esc triggers btnCancel, whose Cancel result closes the dialog without running OnOk;
        ' Enter runs OnOk.
        CancelButton = btnCancel
        Text = "Дата принятия заявления"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(368, 132)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        ' When no date is required, any text, even an unfilled mask, closes with OK.
        If _isDeclarationDateNotEmpty AndAlso Not GALRIRIX.GARTARO.Common.Validation.ValidationContext.DateIsValid(txtDate, False) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Введите дату принятия заявления.")
            Return
        End If
        ' Setting DialogResult closes a modally shown form.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
