Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Applies a registration key (the licence text of the service centre) to the licences of this
''' computer (LicenseService.LoadLicenseResponses); a key that doesn't decode is refused.
''' </summary>
Public Class KeyRenewalForm
    Inherits Form

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(KeyRenewalForm))
    Private ReadOnly _keyText As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}

    Public Sub New(ByVal info As LicenseInfo)
        Text = "Ввод ключа регистрации: " & info.FullName
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(460, 240)
        Dim apply As New Button With {.Text = "Применить", .Dock = DockStyle.Bottom}
        AddHandler apply.Click, AddressOf OnApply
        Controls.Add(_keyText)
        Controls.Add(apply)
    End Sub

    Private Sub OnApply(ByVal sender As Object, ByVal e As EventArgs)
        Try
            LicenseService.LoadLicenseResponses(_keyText.Text.Trim())
            DialogResult = DialogResult.OK
        Catch ex As Exception
            log.Error(ex)
            Alert.Warning(Me, "Ключ регистрации не подходит.")
        End Try
    End Sub
End Class
End Namespace
