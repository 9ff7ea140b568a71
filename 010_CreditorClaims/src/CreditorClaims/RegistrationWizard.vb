Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' The trial registration: the manager's name, number in the register and phone go to the licence
''' server, which sends the trial's code. The server refuses here (LicenseChecker): nothing is granted.
''' </summary>
Public Class RegistrationWizard
    Inherits Form

    Private ReadOnly _lastName As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly _firstName As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly _middleName As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly _efrsbNumber As New TextBox With {.Dock = DockStyle.Top}
    Private ReadOnly _phone As New TextBox With {.Dock = DockStyle.Top}

    Public Sub New()
        Text = "Регистрация пробной версии"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(400, 260)
        Dim register As New Button With {.Text = "Получить код", .Dock = DockStyle.Bottom}
        AddHandler register.Click, AddressOf OnRegister
        For Each field As KeyValuePair(Of String, TextBox) In New Dictionary(Of String, TextBox) From {
                {"Телефон", _phone}, {"Номер в реестре ЕФРСБ", _efrsbNumber}, {"Отчество", _middleName}, {"Имя", _firstName}, {"Фамилия", _lastName}}
            Controls.Add(field.Value)
            Controls.Add(New Label With {.Text = field.Key, .Dock = DockStyle.Top})
        Next
        Controls.Add(register)
    End Sub

    ''' <summary>Opens the wizard filled with the manager the search found.</summary>
    Public Sub M1(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal efrsbNumber As String)
        _lastName.Text = lastName
        _middleName.Text = middleName
        _firstName.Text = firstName
        _efrsbNumber.Text = efrsbNumber
        ShowDialog()
    End Sub

    Private Sub OnRegister(ByVal sender As Object, ByVal e As EventArgs)
        Try
            LicenseChecker.RegisterOnlineSendTrialSMS(_phone.Text.Trim())
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Alert.Warning(Me, "Регистрация не выполнена: " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
