Namespace CreditorClaims
''' <summary>Asks before the offline database is created from the chosen procedures; OK goes on.</summary>
Public Class ConfirmationDialog
    Inherits Form

    Public Sub New()
        Dim message As New Label() With {.Dock = DockStyle.Fill, .Padding = New Padding(12),
            .Text = "Будет создана автономная база с выбранными процедурами. Продолжить?"}
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
        DialogLayout.AddButtons(Me, btnOk, message)
        Text = "Автономная база"
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(400, 120)
        StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
End Namespace
