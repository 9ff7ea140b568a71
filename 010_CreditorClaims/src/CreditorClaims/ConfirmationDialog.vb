Namespace CreditorClaims
''' <summary>Asks before the offline database is created from the chosen procedures; OK goes on.</summary>
Public Class ConfirmationDialog
    Inherits Form

    Public Sub New()
        Dim message As New Label() With {.Dock = DockStyle.Fill, .Padding = New Padding(12),
            .Text = "Будет создана автономная база с выбранными процедурами. Продолжить?"}
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
        buttons.Controls.AddRange({btnCancel, btnOk})
        Controls.Add(message)
        Controls.Add(buttons)
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = "Автономная база"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(400, 120)
        StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
End Namespace
