Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The login of a manager made from the licence, and the rights of a user of the enterprise edition.
Public Class AccessTests

    Public Sub New()
        Settings.SettingsFileName = IO.Path.Combine(IO.Path.GetTempPath(), "gartaro-tests-" & Guid.NewGuid().ToString() & ".config")
    End Sub

    Private Shared Sub DeleteManager(ByVal managerId As Guid)
        Dim ds = ManagerBO.GetById(managerId)
        ds.Manager(0).Delete()
        ManagerBO.Update(ds)
    End Sub

    ' CreateManagerRecord gives the manager a user whose login takes the default password (as the
    ' manager search then logs in automatically), and only that password.
    <Fact>
    Public Sub ManagerRecordLogsInWithTheDefaultPasswordOnly()
        Dim lastName = "Логинов" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim record = ManagerBO.CreateManagerRecord("Иван", "Иванович", lastName, "1", False)
        Try
            Assert.Equal(lastName, record.login)
            Assert.True(UserBO.IsValidLoginPassword(record.login, Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)))
            Assert.False(UserBO.IsValidLoginPassword(record.login, Util.ComputeHashValue("не тот пароль")))
            Dim again = ManagerBO.CreateManagerRecord("иван", "Иванович ", lastName, "1", False)
            Assert.Equal(record.manager_id, again.manager_id)
            Assert.Equal("", again.login)
        Finally
            DeleteManager(New Guid(record.manager_id))
        End Try
    End Sub

    ' In the enterprise edition a user of access level 2 creates only in his procedures and
    ' replaces no claims of another author; outside it nothing is closed.
    <Fact>
    Public Sub RestrictedUserCreatesOnlyInHisProceduresInTheEnterpriseEdition()
        Dim record = ManagerBO.CreateManagerRecord("Пётр", "", "Доступов" & Guid.NewGuid().ToString("N").Substring(0, 8), "", False)
        Dim users = UserBO.GetByManagerId(New Guid(record.manager_id))
        Dim user = users.User(0)
        user.accesslevel = 2
        UserBO.Update(users)
        Dim ownProcedure = Guid.NewGuid(), otherProcedure = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO UserProcedure (user_id, manproc_id) VALUES (@p0, @p1)", Nothing, user.user_id, ownProcedure)
        Dim claims As New DataTable("CreditorClaim")
        claims.Columns.Add("author", GetType(Guid))
        claims.Rows.Add(user.user_id)
        Common.g_IsEnterprise = True
        Try
            AccessInspector.Initialise(user)
            Dim inspector = AccessInspector.Instance
            Assert.False(inspector.ReadOnlyAccessOnCreate(False, ownProcedure, True, ""))
            Assert.True(inspector.ReadOnlyAccessOnCreate(False, otherProcedure, True, ""))
            Assert.True(inspector.ReadOnlyAccessOnCreate(False, Nothing, False, ""))
            Assert.False(inspector.ReadOnlyAccessClaimsForImport(New ArrayList(claims.Rows), ownProcedure))
            claims.Rows.Add(Guid.NewGuid())
            Assert.True(inspector.ReadOnlyAccessClaimsForImport(New ArrayList(claims.Rows), ownProcedure))
            Common.g_IsEnterprise = False
            Assert.False(inspector.ReadOnlyAccessOnCreate(False, otherProcedure, True, ""))
        Finally
            Common.g_IsEnterprise = False
            DataAccess.Execute("DELETE FROM UserProcedure WHERE user_id = @p0", Nothing, user.user_id)
            DeleteManager(New Guid(record.manager_id))
        End Try
    End Sub

End Class
