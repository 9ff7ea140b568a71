' Checks the data layer against a live database. Manager and user rows go through their BO classes
' and are read back, and NULL columns are checked through the typed rows. Settings are saved and
' reloaded, and a fill runs on an already open connection. The SNILS check is checked on its own.
' Each test creates its rows and deletes them in Finally, and each test instance points Settings
' at its own temporary file.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' Runs against the PostgreSQL of scripts/db.sh with the default settings (localhost, gartaro).
Public Class DataLayerTests

    Public Sub New()
        ' xUnit makes a new instance for each test, so each test writes a settings file of its
        ' own.
        Settings.SettingsFileName = IO.Path.Combine(IO.Path.GetTempPath(), "gartaro-tests-" & Guid.NewGuid().ToString() & ".config")
    End Sub

    ' A manager and his user written through ManagerBO/UserBO, and the logins read back the way
    ' StartupModule.LoadUserLogins reads them.
    <Fact>
    Public Sub ManagerAndUserLoginsComeBackAsStartupReadsThem()
        Dim managers As New ManagerDS()
        Dim manager = ManagerBO.NewManagerRow(managers)
        ' The padded last name goes through SetDbValue and is expected back trimmed as "Иванов".
        DBCommon.SetDbValue(manager, "lastname", "  Иванов ", DBCommon.DBTypeEnum.String)
        manager.firstname = "Иван"
        managers.Manager.AddManagerRow(manager)
        ManagerBO.Update(managers)

        Dim users As New UserDS()
        Dim login = "test_" & Guid.NewGuid().ToString("N")
        Dim user = users.User.NewUserRow()
        user.user_id = Guid.NewGuid()
        user.manager_id = manager.manager_id
        user.login = login
        users.User.AddUserRow(user)
        UserBO.Update(users)
        Try
            Dim logins As New ArrayList()
            ' Walks every manager and then each manager's users, collecting the logins the same
            ' way startup does.
            Dim allManagers = ManagerBO.GetAll(Nothing)
            For Each managerRow As ManagerDS.ManagerRow In allManagers.Manager
                Dim managerUsers = UserBO.GetByManagerId(managerRow.manager_id)
                For Each userRow As UserDS.UserRow In managerUsers.User.Rows
                    logins.Add(userRow.login)
                Next
            Next
            Assert.Contains(login, logins.Cast(Of String)())
            Dim stored = ManagerBO.GetById(manager.manager_id).Manager(0)
            Assert.Equal("Иванов", stored.lastname)
            ' The middle name was never set, so it stays NULL.
            Assert.True(stored.IsmiddlenameNull())
        Finally
            ' Only the manager row is deleted. The check after Finally expects the manager's users
            ' to be gone with it.
            manager.Delete()
            ManagerBO.Update(managers)
        End Try
        Assert.Equal(0, UserBO.GetByManagerId(user.manager_id).User.Count)
    End Sub

    ' A changed row is written by its original key; a NULL text reads through its typed column as '' and
    ' still tells NULL, a NULL date (no default) refuses.
    <Fact>
    Public Sub ChangedManagerIsUpdatedAndNullColumnRefuses()
        Dim managers As New ManagerDS()
        Dim manager = ManagerBO.NewManagerRow(managers)
        manager.lastname = "Петров"
        managers.Manager.AddManagerRow(manager)
        ManagerBO.Update(managers)
        Try
            ' An empty string through SetDbValue is stored as NULL. The typed email then reads ""
            ' while IsemailNull is True.
            DBCommon.SetDbValue(manager, "email", "", DBCommon.DBTypeEnum.String)
            ' The date text is read day first: "01.02.2021" comes back as 1 February 2021.
            DBCommon.SetDbValue(manager, "reception_time_begin", "01.02.2021", DBCommon.DBTypeEnum.Date)
            manager.lastname = "Сидоров"
            ' This second Update writes the already saved row, changing its last name, email and
            ' reception start.
            ManagerBO.Update(managers)
            Dim stored = ManagerBO.GetById(manager.manager_id).Manager(0)
            Assert.Equal("Сидоров", stored.lastname)
            Assert.Equal(New DateTime(2021, 2, 1), stored.reception_time_begin)
            Assert.Equal({"", "True"}, {stored.email, stored.IsemailNull().ToString()})
            ' reception_time_end was never set and has no default. Its typed getter throws
            ' StrongTypingException on the NULL.
            Assert.Throws(Of StrongTypingException)(Function() stored.reception_time_end)
        Finally
            manager.Delete()
            ManagerBO.Update(managers)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsSurviveSaveAndNewLoad()
        Settings.Instance.ALastLogin = "user1"
        Settings.Instance.AMessageDays = 12
        Settings.Instance.ALastManager = New Guid("00000005-0000-0000-0000-000000000000")
        Settings.Instance.AStartUpMode = StartUpMode.Login
        Settings.Instance.Save()
        ' IsFirstRun is still True right after the first Save in the same load.
        Assert.True(Settings.Instance.IsFirstRun)

        ' Assigning the same file name again is how the test makes Settings.Instance load anew
        ' from the saved file. After that IsFirstRun is False and the saved values come back.
        Settings.SettingsFileName = Settings.SettingsFileName
        Assert.False(Settings.Instance.IsFirstRun)
        Assert.Equal("user1", Settings.Instance.ALastLogin)
        Assert.Equal(12, Settings.Instance.AMessageDays)
        ' The saved Guid is compared with the Guid DBCommon gives for Observation, so the test
        ' holds only while the two are equal.
        Assert.Equal(DBCommon.GetGuid(DBCommon.ManagerProcedureType.Observation), Settings.Instance.ALastManager)
        Assert.Equal(StartUpMode.Login, Settings.Instance.AStartUpMode)
        ' The settings file is removed only when every assert above has passed.
        IO.File.Delete(Settings.SettingsFileName)
    End Sub

    ' The Fill on a connection the caller holds open (ManagerProcedureBO's reads) sees the rows on it.
    <Fact>
    Public Sub FillOnOpenConnectionReadsManagers()
        Using conn = DB.GetConnectionByConfig()
            DB.OpenDbConnection(conn)
            Dim ds As New ManagerDS()
            ' Guid.Empty matches no manager, so the fill must succeed on the open connection and
            ' return zero rows.
            DataAccess.Fill(conn, ds.Manager, "SELECT * FROM Manager WHERE manager_id = @p0", Guid.Empty)
            Assert.Equal(0, ds.Manager.Count)
            Assert.Equal(DB.DBConnectionType.npgsql, DB.GetConnectionType(conn))
        End Using
    End Sub

    ' The SNILS check number: the weighted sum of the first nine digits, 100 and 101 as 00.
    <Fact>
    Public Sub SnilsCheckNumberIsVerified()
        Dim digits As String = Nothing
        ' The weights 9 down to 1 over 1,1,2,2,3,3,4,4,5 give 9+8+14+12+15+12+12+8+5 = 95. That
        ' equals the check number 95, and digits receives the eleven digits without separators.
        Assert.True(GALRIRIX.GARTARO.Common.Validation.ValidationContext.ValidateSNILS("112-233-445 95", digits))
        Assert.Equal("11223344595", digits)
        ' The same nine digits with 96 fail the check.
        Assert.False(GALRIRIX.GARTARO.Common.Validation.ValidationContext.ValidateSNILS("112-233-445 96", digits))
    End Sub

End Class
