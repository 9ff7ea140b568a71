' Shows a fixed dialog that explains the column order the clipboard import expects, with a single
' OK button. It reads nothing itself; the caller reads the clipboard after OK.
Namespace GARTARO.Data.CS.ImportBankAccount.Forms
''' <summary>Tells how to copy the debtor's accounts from a spreadsheet; OK when they are in the clipboard.</summary>
Public Class ImportAccountForm
    Inherits Form

    Public Sub New()
        Text = "Импорт счетов должника"
        Global.CreditorClaims.DialogLayout.MakeFixedDialog(Me)
        ' A maximum width of 460 with height 0 wraps the text at 460 pixels and lets the label
        ' grow downwards.
        Dim hint As New Label With {.AutoSize = True, .MaximumSize = New Size(460, 0), .Padding = New Padding(8),
            .Text = "Выделите в таблице Excel строки со счетами и скопируйте их (Ctrl+C). Столбцы по порядку: " &
                    "номер счёта, наименование банка, БИК, состояние (Открыт, Заблокирован или Закрыт), дата состояния, дата открытия, примечание. " &
                    "Затем нажмите «ОК»."}
        Dim okButton As New Button With {.Text = "ОК", .DialogResult = DialogResult.OK}
        Global.CreditorClaims.DialogLayout.AddButtons(Me, okButton, hint)
    End Sub
End Class
End Namespace
