Imports System.Data.SqlClient
Imports Npgsql
Imports GALRIRIX.Common.DataMap
Imports GALRIRIX.Filters.Common
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.GARTARO.Data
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

    ' A grid's filter gives the data layer its condition after the prefix and the parameters it names.
    <Fact>
    Public Sub FilterBecomesConditionAndParameters()
        Dim contact As New TableDList(New DatabaseDescription(), Nothing, "Registry", "Registry", "Реестр")
        Dim specs As New FilterItemsSpecs(contact)
        Dim nameSpec As New SFISpec(specs, New UFieldD(contact, "name", SqlDbType.NVarChar, 255, "Кредитор"), "Кредитор")
        Dim filter As New NamedCustomDBFilter(specs, "Банки")
        filter.FieldFilters.Add(nameSpec.CreateField(CompareStringVariants.Like, "банк", True))

        Dim params As New BaseFilterParams(filter, " WHERE ")
        Assert.Equal(" WHERE (Registry.name LIKE @name0)", params.FilterWhere)
        Assert.Equal("%банк%", CType(params.FilterParams.Cast(Of SqlParameter)().Single(Function(p) p.ParameterName = "@name0"), SqlParameter).Value)
        Assert.Equal(String.Empty, New BaseFilterParams(New NamedCustomDBFilter(specs, "Все"), " WHERE ").FilterWhere)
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
