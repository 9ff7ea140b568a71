Namespace CreditorClaims
''' <summary>The list of the users outside the Enterprise edition: the users' list of the manager's own group.</summary>
Public Class UserListForm
    Inherits GARTARO.Data.CS.UserPermission.Forms.FormUserListEnterprise

    Public Sub New()
        MyBase.New(GALRIRIX.GARTARO.Data.DB.g_Connection, GartaroState.CurrentUser, GartaroState.Manager_ID, False)
    End Sub
End Class
End Namespace
