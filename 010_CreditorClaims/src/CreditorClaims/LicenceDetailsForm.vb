' Builds, in code, a fixed read-only dialog listing one licence's manager, key state, contract
' number and registry number. It is closed by its button or by Escape.
Namespace CreditorClaims
''' <summary>The details of one licence of the licence manager (LicenceManagerForm), to read.</summary>
Public Class LicenceDetailsForm
    Inherits Form

    Public Sub New(ByVal info As LicenseInfo)
        Text = "Сведения о регистрации"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(460, 200)
        Dim details As New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
        details.Text = String.Join(Environment.NewLine, {
            "Управляющий: " & info.FullName,
            "Состояние: " & info.KeyState,
            "Номер договора: " & info.ContractNumber,
            "Номер ЕФРСБ: " & info.EfirNumber})
        Dim close As New Button With {.Text = "Закрыть", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
        ' The fill-docked text box is added before the bottom-docked button. Later-added controls
        ' dock first, so the button keeps the bottom strip and the text box fills the rest.
        Controls.Add(details)
        Controls.Add(close)
        CancelButton = close
    End Sub
End Class
End Namespace
