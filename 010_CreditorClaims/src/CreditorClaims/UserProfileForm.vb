Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The profile of a user: login, name and, where asked, his roles in the project groups; and the
''' change of his password ("Сменить пароль"): the current one, then the new one twice.
''' </summary>
Public Class UserProfileForm
    Inherits Form

    Private ReadOnly _userId As Guid
    Friend ReadOnly txtOldPassword As New TextBox With {.UseSystemPasswordChar = True, .Width = 200}
    Friend ReadOnly txtNewPassword As New TextBox With {.UseSystemPasswordChar = True, .Width = 200}
    Friend ReadOnly txtConfirmPassword As New TextBox With {.UseSystemPasswordChar = True, .Width = 200}
    Friend ReadOnly btnChangePassword As New Button With {.Text = "Сменить пароль", .AutoSize = True}

    Public Sub New(ByVal userId As Guid, ByVal showRoles As Boolean)
        _userId = userId
        Dim user = New GARTARO.Data.CS.UserPermission.UserPermissionController(GALRIRIX.GARTARO.Data.DB.g_Connection).GetUserById(userId)
        Dim lines As New List(Of String)
        If user IsNot Nothing Then
            lines.Add("Логин: " & user.Login)
            lines.Add("ФИО: " & user.FullName)
            If showRoles Then lines.AddRange(user.UserRoles.Select(Function(r) r.ProjectGroup.Title & ": " & r.Role.Title))
        End If
        Text = "Профиль пользователя"
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(420, 360)
        Dim passwords As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Bottom}
        Dim captions = {"Текущий пароль", "Новый пароль", "Новый пароль ещё раз"}
        Dim boxes = {txtOldPassword, txtNewPassword, txtConfirmPassword}
        For i = 0 To boxes.Length - 1
            passwords.Controls.Add(New Label With {.Text = captions(i), .AutoSize = True}, 0, i)
            passwords.Controls.Add(boxes(i), 1, i)
        Next
        passwords.Controls.Add(btnChangePassword, 1, boxes.Length)
        AddHandler btnChangePassword.Click, AddressOf OnChangePassword
        AcceptButton = btnChangePassword
        Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical, .Text = String.Join(Environment.NewLine, lines)})
        Controls.Add(passwords)
    End Sub

    ''' <summary>Stores the new password's hash (as the login compares it) once the current one is right and the new one is given twice alike.</summary>
    Private Sub OnChangePassword(ByVal sender As Object, ByVal e As EventArgs)
        Dim users = UserBO.GetById(_userId)
        If users.User.Count = 0 Then Return
        Dim user = users.User(0)
        Dim stored = If(user.IsNull("password"), String.Empty, user.password)
        If stored <> Util.ComputeHashValue(txtOldPassword.Text) Then
            Alert.Warning(Me, "Текущий пароль введён неверно.")
            Return
        End If
        If String.IsNullOrEmpty(txtNewPassword.Text) OrElse txtNewPassword.Text <> txtConfirmPassword.Text Then
            Alert.Warning(Me, "Новый пароль не введён или не совпадает с повторным вводом.")
            Return
        End If
        user.password = Util.ComputeHashValue(txtNewPassword.Text)
        UserBO.Update(users)
        ' The automatic login keeps the password's hash; it must be the new one.
        If Settings.Instance.AIsAutoLogin Then Settings.Instance.APasswdHash = user.password
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
