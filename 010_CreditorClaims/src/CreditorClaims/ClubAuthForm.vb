' Loads the current user's stored club login, decrypted password and auto-login flag into the
' form, and on OK either writes them back through UserBO or clears them. The Saved fields keep the
' values shown at load, so OK can skip the update when nothing changed. Two checkbox handlers keep
' auto-login and save-to-base in step.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class ClubAuthForm
    Private mlvUser As UserDS.UserRow
    Public SavedLogin As String
    Public SavedPassword As String
    Public AutoLoginEnabled As Boolean

    Private Sub FormAuthClubAU_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Row kept for OK, which re-reads the user by its id and copies edits onto the fresh row,
        ' because only that dataset is passed to UserBO.Update.
        mlvUser = UserBO.GetById(GartaroState.CurrentUser.Id).User(0)
        SavedLogin = mlvUser.club_au_login
        txtClubAULogin.Text = SavedLogin

        If mlvUser.Isclub_au_passwordNull() OrElse String.IsNullOrEmpty(mlvUser.club_au_password) Then
            SavedPassword = String.Empty
        Else
            SavedPassword = Util.DecriptString(DBCommon.StringDBValue(mlvUser, "club_au_password", DBCommon.DBTypeEnum.String))
            txtClubAUPassword.Text = SavedPassword
        End If

        ' With no stored login or password, auto-login defaults to on and the stored flag is
        ' ignored; a blank login plus a null password gives a checked box.
        If String.IsNullOrEmpty(SavedLogin) AndAlso String.IsNullOrEmpty(SavedPassword) Then
            AutoLoginEnabled = True
        Else
            AutoLoginEnabled = mlvUser.club_au_auto_login
        End If
        chbAutoLogin.Checked = AutoLoginEnabled
        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Dim lUserDS = UserBO.GetById(mlvUser.user_id)
        Dim lvUser = lUserDS.User(0)

        If chbSaveToBase.Checked Then
            ' The check compares the plain-text password with SavedPassword, so encryption runs
            ' only when something differs from the loaded values.
            If txtClubAULogin.Text <> SavedLogin OrElse
                txtClubAUPassword.Text <> SavedPassword OrElse
                chbAutoLogin.Checked <> AutoLoginEnabled Then

                mlvUser.club_au_login = txtClubAULogin.Text
                mlvUser.club_au_auto_login = chbAutoLogin.Checked
                Dim lEncryptedString As String
                lEncryptedString = Util.EncriptString(txtClubAUPassword.Text)
                mlvUser.club_au_password = lEncryptedString
                lvUser.club_au_login = mlvUser.club_au_login
                lvUser.club_au_password = mlvUser.club_au_password
                lvUser.club_au_auto_login = mlvUser.club_au_auto_login
                UserBO.Update(lUserDS)
            End If
            SavedLogin = txtClubAULogin.Text
            SavedPassword = txtClubAUPassword.Text
        Else
            ' An unchecked save box clears the stored credentials and auto-login, and the update
            ' runs even if they were already empty.
            SavedLogin = String.Empty
            SavedPassword = String.Empty
            mlvUser.club_au_login = String.Empty
            mlvUser.club_au_password = String.Empty
            mlvUser.club_au_auto_login = False
            lvUser.club_au_login = String.Empty
            lvUser.club_au_password = String.Empty
            lvUser.club_au_auto_login = False
            UserBO.Update(lUserDS)
        End If
    End Sub

    Private Sub chbSaveToBase_CheckedChanged(sender As Object, e As EventArgs) Handles chbSaveToBase.CheckedChanged
        ' Clearing save also clears auto-login, and the next handler does the reverse, so
        ' auto-login is never left on without save.
        If Not chbSaveToBase.Checked Then
            chbAutoLogin.Checked = False
        End If
    End Sub

    Private Sub chbAutoLogin_CheckedChanged(sender As Object, e As EventArgs) Handles chbAutoLogin.CheckedChanged
        If chbAutoLogin.Checked Then
            chbSaveToBase.Checked = True
        End If
    End Sub
End Class
End Namespace
