Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Interop

' The publishing robots (EFRSB and the court site) as the program opens them, the court-site link,
' the analytics' request history taken from the service, and the address dialog.
Public Class RobotJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' An EFRSB message of the procedure (Efir's typed message, as the procedure's menu posts it):
    ' the robot's window opens on the login with the chain login - debtor - message type - message
    ' from the shipped config, the message's script loaded, the data in its vault.
    <Fact>
    Public Sub EfrsbMessageOpensItsRobot()
        Dim managerId = Guid.NewGuid(), deptorId = Guid.NewGuid(), procedureId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, efir_login, efir_pswd) VALUES (@p0, 'Робов', 'Иван', 'Петрович', 'robov', 'secret')", Nothing, managerId)
        ' The debtor as its card keeps it: its addresses, phone and registration data filled.
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, fullname, inn, ogrn, okpo, category, post_index, region1, city, a_address, city2, a_address2, phone_code, phone, sex) " &
                           "VALUES (@p0, 'ООО Ромашка', 'Общество с ограниченной ответственностью «Ромашка»', '7701234567', '1027700000001', '12345678', 'Обычная', '101000', 'Москва', 'Москва', 'ул. Мира, 1', 'Москва', 'ул. Мира, 1', '495', '1234567', 0)", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, 'Конкурсное производство')", Nothing, procedureId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, verdict_id, closed) VALUES (@p0, @p1, @p2, @p3, 'А40-1/2024', FALSE)", Nothing, Guid.NewGuid(), managerId, deptorId, procedureId)

        Efir.EfirProcedureExtensionMessage(managerId, procedureId, deptorId, Nothing)
        Dim form = Application.OpenForms.OfType(Of GALRIRIX.EfirLib.BrowserForm)().Single()
        Try
            Dim chain = form.Controller.CurrentActionChain
            Assert.Equal({"login", "FillOrganizationForm", "MessageTypeChoose", "TextMessage"}, chain.Select(Function(a) a.SystemName))
            Assert.Equal("Сообщение о продлении срока процедуры", chain.UserSecelctedAction.ReadbleName)
            Assert.Equal("http://bankrot.fedresurs.ru/BackOffice/Login.aspx", chain.CurrentAction.UrlForProcess)
            Assert.Contains("function process", chain.UserSecelctedAction.LoadScriptByType(GALRIRIX.EfirLib.ScriptTypes.ProcessScript))
            Assert.Equal({"А40-1/2024", "Сообщение о продлении срока процедуры"}, {form.Controller.ParamsVault.GetDataByParamName("CaseNumber"), form.Controller.ParamsVault.GetDataByParamName("MessageType")})
            Assert.Equal({"robov", "secret"}, chain.GetCurActionParams(form.Controller.ParamsVault))
        Finally
            form.Close()
        End Try
        ' Its window closed, the next message opens a new one.
        Efir.EfirStatementAUMessage(managerId, procedureId, deptorId, Nothing)
        Dim second = Application.OpenForms.OfType(Of GALRIRIX.EfirLib.BrowserForm)().Single()
        Assert.Equal("Сообщение о заявлении арбитражного управляющего", second.Controller.CurrentActionChain.UserSecelctedAction.ReadbleName)
        second.Close()
    End Sub

    ' Both EFRSB configs hold an action for every message the program posts, each running a
    ' script that defines what the form calls, and the checks the robot runs before a message.
    <Fact>
    Public Sub EfrsbConfigsHoldEveryMessage()
        Dim posted = Interop.Efir.Controller.ControllerEFRSB.GetKnownMessageTypes().Select(Function(t) t.Value).
            Concat({"Вход на сайт ЕФРСБ от имени пользователя", "Добавить должника", "Заполнение сообщения на ЕФРСБ о собрании кредиторов",
                    "Заполнение сообщения на ЕФРСБ о судебном акте", "Проведение торгов", "Результат проведения собрания кредиторов",
                    "Сообщение на Федресурсе", "Уведомление о получении требования кредитора", "Сообщение о продлении срока процедуры"})
        For Each config In {"ActionConfig.xml", "ActionConfigPhysical.xml"}
            Dim controller As New GALRIRIX.EfirLib.ActionController(config)
            For Each name In posted
                Dim action = controller.AvelableActions.GetActionByReadbleName(name)
                Assert.True(action IsNot Nothing, config & ": " & name)
                Assert.Contains("function process", action.LoadScriptByType(GALRIRIX.EfirLib.ScriptTypes.ProcessScript))
            Next
            Assert.Contains("function check", controller.AvelableActions.GetActionBySystemName(If(config = "ActionConfig.xml", "FillOrganizationForm", "FillOrganizationFormPhys")).LoadScriptByType(GALRIRIX.EfirLib.ScriptTypes.CheckScript))
            Assert.Contains("function check", controller.LoadScriptByName(If(config = "ActionConfig.xml", "OrgFormCheckFill.js", "CheckFillDeptorFormPhyz.js")))
        Next
    End Sub

    ' The court-site robot as Arbitr makes it: a filing opens its window on the login to the
    ' court's cabinet, chained with the appeal's choice and the filing's form, from the shipped config.
    <Fact>
    Public Sub CourtRobotOpensItsChain()
        Dim robot As New GALRIRIX.WBI.Arbitr.ArbitrActionController("ActionConfigArbitr.xml")
        Dim form = robot.OpenFormWithAction("Подать иной документ")
        Try
            Assert.Equal({"ArbitrAuth", "AppealSelection", "FillAppeal"}, robot.CurrentActionChain.Select(Function(a) a.SystemName))
            Assert.Equal("https://my.arbitr.ru/", robot.CurrentActionChain.CurrentAction.UrlForProcess)
            Assert.True(form.Visible)
            Assert.Contains("function process", GALRIRIX.WBI.Base.ScriptLoader.Instance(robot.assemblyName).LoadScriptByType(GALRIRIX.WBI.Base.ScriptTypes.ProcessScript, "FillAppeal"))
        Finally
            form.Close()
        End Try
    End Sub

    ' The court-site link (OpenVerdictPage, the court documents' and the procedure card's) goes to
    ' the case's card: the default address keeps its "/".
    <Fact>
    Public Sub CourtSiteLinkBuildsTheCaseCard()
        Dim link = Settings.Instance.ALinkArbitr
        Settings.Instance.ALinkArbitr = New Settings().ALinkArbitr
        Try
            Assert.Equal("https://kad.arbitr.ru/Card?number=" & Uri.EscapeDataString("А40-1/2024"), Arbitr.CaseCardAddress("А40-1/2024"))
        Finally
            Settings.Instance.ALinkArbitr = link
        End Try
    End Sub

    ' The request check (QueryCheckTask) against the analytics service: the user's requests come
    ' into the history the grid shows, a done one with its message; opening it caches its result.
    <Fact>
    Public Sub RequestHistoryComesFromTheService()
        Const prefix = "http://127.0.0.1:18791/"
        Dim email = "h27-" & Guid.NewGuid().ToString("N") & "@localhost"
        Dim code = "R-" & Guid.NewGuid().ToString("N")
        Dim userId = Guid.NewGuid()
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = userId}
        AtAnalyticsService(prefix, email,
            Sub() Serving(prefix, email, "{""code"": """ & code & """, ""type"": ""company"", ""inn"": ""7707083893"", ""ogrn"": ""1027700132195"", ""status"": ""1"", ""date_start"": ""2024-01-10"", ""access"": ""1"", ""name"": ""ПАО Банк"", ""email"": """ & email & """, ""message"": ""<p>Сведения о ПАО Банк</p>""}",
                Sub()
                    RunCheck()

                    Dim main = GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.View
                    Dim state = main.State
                    main.State = New GartaroState(main) With {.CurrentSection = "AnalyticsRequestHistory"}
                    Dim shown As DataTable
                    Try
                        shown = New AnalyticsRequestHistoryGrid(New GALRIRIX.Common.UI.Base.BaseView()).DataSource
                    Finally
                        main.State = state
                    End Try
                    Dim row = CType(shown.Rows.Cast(Of DataRow)().Single(), AnalyticsQueryDS.AnalyticsQueryRow)
                    Assert.Equal({code, "company", "ПАО Банк", "1"}, {row.code, row.type, row.name, row.status.ToString()})
                    Assert.False(row.Isdate_completeNull())
                    Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT count(*) FROM Messages WHERE user_id = @p0 AND object_id = @p1", Nothing, userId, row.analytics_query_id)))

                    Dim cached = AnalyticsController.CacheResult(row)
                    Assert.Contains("Сведения о ПАО Банк", IO.File.ReadAllText(cached))
                    Assert.Equal(IO.Path.GetFileName(cached), AnalyticsQueryBO.GetById(row.analytics_query_id).AnalyticsQuery(0).cache_file)
                End Sub))
    End Sub

    ' A request still being prepared comes in without its completion; once the service reports it
    ' done, the next check (by its code) completes the same row and posts its message.
    <Fact>
    Public Sub RequestDoneLaterIsCompleted()
        Const prefix = "http://127.0.0.1:18792/"
        Dim email = "h27-" & Guid.NewGuid().ToString("N") & "@localhost"
        Dim userId = Guid.NewGuid()
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = userId}
        Dim rows = Function() DataAccess.Fill(New DataTable(), "SELECT status, date_complete, (SELECT count(*) FROM Messages M WHERE M.object_id = Q.analytics_query_id AND M.user_id = @p1) AS posted FROM AnalyticsQuery Q WHERE user_email = @p0", Nothing, email, userId).Rows.Cast(Of DataRow)().
                              Select(Function(r) r("status").ToString() & " " & (Not IsDBNull(r("date_complete"))).ToString() & " " & r("posted").ToString()).ToList()
        AtAnalyticsService(prefix, email,
            Sub()
                CheckAgainst(prefix, email, "2")
                Assert.Equal({"2 False 0"}, rows())
                CheckAgainst(prefix, email, "1")
                Assert.Equal({"1 True 1"}, rows())
            End Sub)
    End Sub

    ' QueryCheckTask run once against the service holding one request of the user in the state given.
    Private Shared Sub CheckAgainst(ByVal prefix As String, ByVal email As String, ByVal status As String)
        Serving(prefix, email, "{""code"": ""R-" & email & """, ""type"": ""person"", ""inn"": ""500100732259"", ""status"": """ & status & """, ""date_start"": ""2024-02-01"", ""access"": ""3"", ""name"": ""Иванов И. И."", ""email"": """ & email & """}", AddressOf RunCheck)
    End Sub

    ' The program's analytics link and its last user's email pointed at the service on prefix while work runs.
    Friend Shared Sub AtAnalyticsService(ByVal prefix As String, ByVal email As String, ByVal work As System.Action)
        Dim analytics = Settings.Instance.ALinkAnalytics, lastEmail = Settings.Instance.ALastUserEmail
        Settings.Instance.ALinkAnalytics = prefix.TrimEnd("/"c)
        GALRIRIX.GARTARO.Analytics.API.APIStorageLinks.LinkUrl = Settings.Instance.ALinkAnalytics
        Settings.Instance.ALastUserEmail = email
        Try
            work()
        Finally
            Settings.Instance.ALinkAnalytics = analytics
            GALRIRIX.GARTARO.Analytics.API.APIStorageLinks.LinkUrl = analytics
            Settings.Instance.ALastUserEmail = lastEmail
        End Try
    End Sub

    ' The service on prefix holding one request (its JSON) of the user with the email while work runs.
    Friend Shared Sub Serving(ByVal prefix As String, ByVal email As String, ByVal request As String, ByVal work As System.Action)
        Dim data = IO.Path.GetTempFileName()
        IO.File.WriteAllText(data, "{""user"": {""id"": ""7"", ""email"": """ & email & """}, ""companies"": [], ""sro"": [], ""requests"": [" & request & "]}")
        Try
            Using New AnalyticsService.AnalyticsServer(prefix, data)
                work()
            End Using
        Finally
            IO.File.Delete(data)
        End Try
    End Sub

    ' The analytics requests' check (QueryCheckTask) run once, to its end.
    Friend Shared Sub RunCheck()
        Dim task As New QueryCheckTask()
        task.RunNow()
        LookupImportJobTests.WaitUntil(Function() Not task.IsBusy)
    End Sub

    ' The address dialog (FormAddress): an address kept only as text keeps it on OK; changed parts
    ' make the text anew.
    <Fact>
    Public Sub AddressDialogKeepsTheTextAddress()
        Dim kept As New GALRIRIX.GARTARO.Domain.Address.Address With {.AddressString = "г. Тверь, ул. Мира, д. 1, оф. 5"}
        Using form As New GALRIRIX.GARTARO.WebForms.AddressForm.FormAddress(kept, New GALRIRIX.GARTARO.WebForms.AddressForm.AddressOptions())
            form.Show()
            Ok(form).PerformClick()
            Assert.Equal("г. Тверь, ул. Мира, д. 1, оф. 5", form.Address.AddressString)
        End Using
        Using form As New GALRIRIX.GARTARO.WebForms.AddressForm.FormAddress(kept, New GALRIRIX.GARTARO.WebForms.AddressForm.AddressOptions())
            form.Show()
            Texts(form).Last().Text = "ул. Ленина, 2"
            Ok(form).PerformClick()
            Assert.Equal("ул. Ленина, 2", form.Address.AddressString)
        End Using
    End Sub

    Private Shared Function Texts(ByVal form As Control) As IEnumerable(Of TextBox)
        Return form.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is TextBox, {CType(c, TextBox)}, Texts(c)))
    End Function

    Private Shared Function Ok(ByVal form As Control) As Button
        Return All(form).OfType(Of Button)().Single(Function(b) b.Text = "ОК")
    End Function

    Private Shared Function All(ByVal control As Control) As IEnumerable(Of Control)
        Return control.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

End Class
