Namespace CreditorClaims
''' <summary>The profile of a user: login, name and, where asked, his roles in the project groups.</summary>
Public Class UserProfileForm
    Inherits Form

    Public Sub New(ByVal userId As Guid, ByVal showRoles As Boolean)
        Dim user = New GARTARO.Data.CS.UserPermission.UserPermissionController(GALRIRIX.GARTARO.Data.DB.g_Connection).GetUserById(userId)
        Dim lines As New List(Of String)
        If user IsNot Nothing Then
            lines.Add("Логин: " & user.Login)
            lines.Add("ФИО: " & user.FullName)
            If showRoles Then lines.AddRange(user.UserRoles.Select(Function(r) r.ProjectGroup.Title & ": " & r.Role.Title))
        End If
        Text = "Профиль пользователя"
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(420, 260)
        Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical, .Text = String.Join(Environment.NewLine, lines)})
    End Sub
End Class
End Namespace
