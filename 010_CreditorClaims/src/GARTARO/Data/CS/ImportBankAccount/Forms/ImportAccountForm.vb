Namespace GARTARO.Data.CS.ImportBankAccount.Forms
''' <summary>Tells how to copy the debtor's accounts from a spreadsheet; OK when they are in the clipboard.</summary>
Public Class ImportAccountForm
    Inherits Form

    Public Sub New()
        Text = "Импорт счетов должника"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Dim hint As New Label With {.AutoSize = True, .MaximumSize = New Size(460, 0), .Padding = New Padding(8),
            .Text = "Выделите в таблице Excel строки со счетами и скопируйте их (Ctrl+C). Столбцы по порядку: " &
                    "номер счёта, наименование банка, БИК, состояние (Открыт, Заблокирован или Закрыт), дата состояния, дата открытия, примечание. " &
                    "Затем нажмите «ОК»."}
        Dim okButton As New Button With {.Text = "ОК", .DialogResult = DialogResult.OK}
        Dim cancelButton As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom}
        buttons.Controls.AddRange({cancelButton, okButton})
        Controls.Add(hint)
        Controls.Add(buttons)
        AcceptButton = okButton
        CancelButton = cancelButton
    End Sub
End Class
End Namespace
