' The code typed into the text box is checked by LicenseService.FindRegistrarByCode when the
' button is pressed. The form closes with OK only on success; otherwise it shows a warning and
' stays open for another try.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' Activates the support of a licence by its code (LicenseService.FindRegistrarByCode); a code
''' that fits no manager of this computer is refused.
''' </summary>
Public Class SupportActivationForm
    Inherits Form

    Private ReadOnly _code As New TextBox With {.Dock = DockStyle.Top}

    Public Sub New(Optional ByVal info As LicenseInfo = Nothing)
        Text = "Активация технической поддержки" & If(info Is Nothing, String.Empty, ": " & info.FullName)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(400, 60)
        Dim apply As New Button With {.Text = "Активировать", .Dock = DockStyle.Bottom}
        AddHandler apply.Click, AddressOf OnApply
        Controls.Add(_code)
        Controls.Add(apply)
    End Sub

    Private Sub OnApply(ByVal sender As Object, ByVal e As EventArgs)
        Dim supportUpdated As Boolean
        ' Both conditions must hold: a non-empty registrar with supportUpdated False is still
        ' refused.
        If String.IsNullOrEmpty(LicenseService.FindRegistrarByCode(_code.Text, supportUpdated)) OrElse Not supportUpdated Then
            Alert.Warning(Me, "Код активации не подходит.")
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
