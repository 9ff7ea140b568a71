' The constructor copies the proxy values from the shared Settings.Instance into the fields, and
' only OnSave writes them back. With the box ticked, the port must parse as an integer and
' Settings.VerifyingAccessLink must accept the trimmed address, port, login and password before
' anything is stored. With the box cleared, both checks are skipped and only AUseProxy is set to
' False. Once the checks pass, the dialog closes with OK.
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' The proxy of the program's connections (Settings.AUseProxy, AProxyServer, AProxyPort, AProxyLogin,
''' AProxyPassword): saved only when a connection through it succeeds, as the manager search page does.
''' </summary>
Public Class ProxySettingsForm
    Inherits Form

    Private ReadOnly chkUseProxy As New CheckBox With {.Text = "Использовать прокси-сервер", .AutoSize = True}
    Private ReadOnly txtServer As New TextBox
    Private ReadOnly txtPort As New TextBox
    Private ReadOnly txtLogin As New TextBox
    Private ReadOnly txtPassword As New TextBox With {.UseSystemPasswordChar = True}

    Public Sub New()
        Text = "Настройки прокси-сервера"
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        ClientSize = New Size(360, 200)
        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        layout.Controls.Add(chkUseProxy)
        layout.SetColumnSpan(chkUseProxy, 2)
        ' Each tuple pairs a caption with its box, and the label and the box are added in turn.
        ' The two-column layout therefore puts the caption on the left and its 220-pixel box
        ' beside it, one row per field, under the check box that spans both columns.
        For Each row In {Tuple.Create("Адрес", CType(txtServer, Control)), Tuple.Create("Порт", CType(txtPort, Control)),
                         Tuple.Create("Логин", CType(txtLogin, Control)), Tuple.Create("Пароль", CType(txtPassword, Control))}
            layout.Controls.Add(New Label With {.Text = row.Item1, .AutoSize = True})
            row.Item2.Width = 220
            layout.Controls.Add(row.Item2)
        Next
        Dim ok As New Button With {.Text = "Сохранить"}
        AddHandler ok.Click, AddressOf OnSave
        layout.Controls.Add(ok)
        Controls.Add(layout)
        ' The fields are filled only after the layout is built. The port is shown as its decimal
        ' text, so a stored 8080 appears as "8080".
        chkUseProxy.Checked = Settings.Instance.AUseProxy
        txtServer.Text = Settings.Instance.AProxyServer
        txtPort.Text = Settings.Instance.AProxyPort.ToString()
        txtLogin.Text = Settings.Instance.AProxyLogin
        txtPassword.Text = Settings.Instance.AProxyPassword
    End Sub

    Private Sub OnSave(sender As Object, e As EventArgs)
        Dim port As Integer
        ' The port is parsed only when the proxy is on, and the parse fills port, which is stored
        ' below. A cleared box skips this, so port stays 0, but that value is never written.
        If chkUseProxy.Checked AndAlso Not Integer.TryParse(txtPort.Text.Trim(), port) Then
            Alert.Warning(Me, "Порт прокси-сервера должен быть числом.")
            Return
        End If
        If chkUseProxy.Checked AndAlso Not Settings.VerifyingAccessLink(True, txtServer.Text.Trim(), txtPort.Text.Trim(), txtLogin.Text.Trim(), txtPassword.Text.Trim(), "") Then
            Alert.Warning(Me, "Не удалось подключиться через указанный прокси-сервер.")
            Return
        End If
        ' AUseProxy is written in both cases, but the other four values only when the proxy is on.
        ' Switching the proxy off therefore keeps the last saved address, port, login and
        ' password.
        Settings.Instance.AUseProxy = chkUseProxy.Checked
        If chkUseProxy.Checked Then
            Settings.Instance.AProxyServer = txtServer.Text.Trim()
            Settings.Instance.AProxyPort = port
            Settings.Instance.AProxyLogin = txtLogin.Text.Trim()
            Settings.Instance.AProxyPassword = txtPassword.Text.Trim()
        End If
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
End Namespace
