Imports Npgsql
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.FO
Imports GARTARO.UserPermission

Public Class DatabaseFixture
    Public Sub New()
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class AppJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' In the enterprise edition the administrators (access level 0 or 1) may run every operation,
    ' the other employees all but the leader's; outside it everything is open.
    <Fact>
    Public Sub LeaderOperationsNeedAnAdministrator()
        Dim admin = Guid.NewGuid(), employee = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel) VALUES (@p0, @p1, 1), (@p2, @p3, 2)", Nothing,
                           admin, "admin-" & admin.ToString("N"), employee, "empl-" & employee.ToString("N"))
        GALRIRIX.GARTARO.Common.Common.g_IsEnterprise = True
        Try
            Assert.True(PermissionChecker.IsOperationAvailable(admin, Nothing, "User.Create"))
            Assert.False(PermissionChecker.IsOperationAvailable(employee, Nothing, "User.Create"))
            Assert.True(PermissionChecker.IsOperationAvailable(employee, Nothing, "CommonEmployer.Open"))
            Assert.False(PermissionChecker.IsOperationAvailable(Guid.NewGuid(), Nothing, "CommonEmployer.Open"))
        Finally
            GALRIRIX.GARTARO.Common.Common.g_IsEnterprise = False
        End Try
        Assert.True(PermissionChecker.IsOperationAvailable(employee, Nothing, "User.Create"))
    End Sub

    ' A preset of the claims' list gives the query its queue and part as the parameters the page
    ' reads (filter_queue, filter_part); a building's debtor has queue 10 as its third queue.
    <Fact>
    Public Sub RegistryPresetGivesQueueAndPart()
        Dim preset = RegistryClaimFO.Instance.PredefinedFilters.Cast(Of NamedCustomDBFilter)().Single(Function(f) f.Name = "Третья очередь. Требования, обеспеченные залогом")
        Dim params As New BaseFilterParams(preset, " WHERE ")
        Assert.Equal(" WHERE (Registry.filter_queue = @filter_queue01) AND (Registry.filter_part = @filter_part11)", params.FilterWhere)
        Assert.Equal({3D, 1D}, params.FilterParams.Cast(Of IDataParameter)().Select(Function(p) CDec(p.Value)))
        Dim builderThird = RegistryClaimFO.Instance.PredefinedFiltersBuilder.Cast(Of NamedCustomDBFilter)().Single(Function(f) f.Name = "Третья очередь")
        Assert.Equal(10D, CDec(New BaseFilterParams(builderThird, " WHERE ").FilterParams.Cast(Of IDataParameter)().Single().Value))
        Assert.Equal(String.Empty, New BaseFilterParams(RegistryClaimFO.Instance.AllFilter, " WHERE ").FilterWhere)
    End Sub

    ' Once the templates' list is loaded the folder for the user's own templates is there.
    <Fact>
    Public Sub CustomTemplateFolderIsMade()
        Dim folder = Path.Combine(Path.GetTempPath(), "gartaro-tpl-" & Guid.NewGuid().ToString("N"), "custom")
        GALRIRIX.ReportLib.Config.TheInstance.TplCustomDir = folder
        CreditorClaims.ReportInitializer.CheckReportTemplates()
        Assert.True(Directory.Exists(folder))
        Directory.Delete(Path.GetDirectoryName(folder), True)
    End Sub

End Class
