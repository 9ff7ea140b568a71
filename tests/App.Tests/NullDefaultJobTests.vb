Imports System.Reflection
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.CreditorRegistry.Models
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GARTARO.Data.CS.ProcedureRegister
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

' Jobs on rows the program makes with fields left empty (registration, the cards, the imports), which
' the readers take as they are: the EFRSB message, the claim card's company creditor, the meetings'
' lists and first meeting, the contacts' export, a citizen's debtor card, the accounting's balance.
Public Class NullDefaultJobTests
    Implements IClassFixture(Of DatabaseFixture)
    Implements IDisposable

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Пустов', 'Павел', 'Ильич', TRUE)", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "null-" & _userId.ToString("N"), _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, _procedureId, "Конкурсное производство " & _mark)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
        If GAppContext.Instance.MainForm Is Nothing Then GAppContext.Instance.MainForm = New Form()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryJobTests.Unjoined()
    End Sub

    ' A procedure typed in (ProcedureRegistrar's ProcedureCreateForm, then its SaveProcedure).
    Private Function Register(ByVal debtorName As String, Optional ByVal procedureId As Guid = Nothing) As CourtProcedureInfo
        Return CardJobTests.RegisterTyped(_managerId, _userId, If(procedureId = Guid.Empty, _procedureId, procedureId), debtorName, "", "Арбитражный суд " & _mark)
    End Function

    ' The debtor's card opened for the procedure and saved with OK; what else it showed (an error) is returned.
    Private Shared Function SaveDebtorCard(ByVal manProcId As Guid, ByVal fill As Action(Of DebtorPropertiesForm)) As List(Of String)
        Dim messages As New List(Of String)
        Dim errors As EventHandler = Sub(o, e) messages.Add(CType(e, Alert.ErrorEventArgs).Exception.ToString())
        AddHandler Alert.SendError, errors
        CardJobTests.AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(manProcId)
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                fill(card)
                                                                If Not card.btnOk.Enabled Then messages.Add("OK is disabled")
                                                                card.btnOk.PerformClick()
                                                                If card.DialogResult <> DialogResult.OK Then messages.Add("the card stays open")
                                                            End Sub, Sub(f) If f IsNot card Then messages.Add(f.Text & ":" & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f))))
                       End Using
                   End Sub)
        RemoveHandler Alert.SendError, errors
        Return messages
    End Function

    ' The company creditor typed into the claim card, as its SaveContact stores it through the
    ' mapper (a name and INN, no postal address), and a claim of the third queue (part 2) for it.
    Private Function TypedCompanyCreditor(ByVal manProcId As Guid, ByVal name As String) As Guid
        Dim page = "{""Тип"":""company"",""Наименование"":""" & name & """,""ИНН"":""6901000010""," &
                   """Адрес"":{""Фактический"":{""City"":""г. Тверь"",""Street"":""ул. Мира, 3""},""Почтовый"":{}}}"
        Dim contacts As New ContactDS()
        Dim contact = ContactBO.NewContactRow(contacts)
        CreditorContactMapper.ApplyCreditor(contact, Nothing, JsonConvert.DeserializeObject(Of КредиторЮЛ)(page))
        contacts.Contact.AddContactRow(contact)
        Dim contactId = ContactBO.Create(contacts)
        Dim ds As New CreditorRegistryDS()
        Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        line.manproc_id = manProcId
        line.contact_id = contactId
        line.queue = 3
        line.part = 2
        line.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manProcId, contactId, Nothing)
        line.number_line = CreditorRegistryBO.GetNextNumberLine(manProcId, 3, 2, Guid.Empty, Nothing)
        ds.CreditorRegistry.AddCreditorRegistryRow(line)
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = line.registry_id
        claim.manproc_id = manProcId
        claim.claim_no = CreditorClaimBO.GetNextNumber(manProcId, Guid.Empty, 3, Nothing)
        claim.number_line = CreditorClaimBO.GetNextNumberLine(manProcId, 3, 2, Guid.Empty, Nothing)
        claim.claim_sum = 1000D
        claim.include = True
        claim.date_in = New Date(2024, 1, 10)
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        CreditorClaimBO.Create(ds, "", Nothing)
        Return contactId
    End Function

    ' The meetings' section of the procedure as the main window opens it (RegistryJobTests.Joined:
    ' MainMenuController's constructor can't run under Mono).
    Private Function MeetingsSection(ByVal info As CourtProcedureInfo) As AssemblyController
        Dim view As New RegistryJobTests.MainView()
        Dim state As New GartaroState(view) With {.ProcedureID = _procedureId, .DebtorID = info.Debtor.Id}
        GartaroState.Manager_ID = _managerId
        Dim controller = RegistryJobTests.Joined(Of AssemblyController)(view)
        controller.AssemblyType = AssemblyType.CreditorAssembly
        Dim section As New ArbitratorMenu()
        section.State = New AssemblySource(section)
        state.ContentView = section
        state.CurrentSection = "AssemblyCreditorSection"
        Return controller
    End Function

    ' The EFRSB message of a procedure's introduction (Efir, as the procedure's menu posts it) for a
    ' registered debtor saved through its card with OKPO and category left empty, and a manager saved
    ' through his card without an EFRSB login: the robot's window opens with the debtor's data.
    <Fact>
    Public Sub EfrsbMessageOpensForFieldsLeftEmpty()
        Dim info = Register("ООО Эфир " & _mark, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy))
        Assert.Empty(SaveDebtorCard(info.ManProcId, Sub(card) card.txtINN.Text = "6901000007"))
        CardJobTests.AsLoggedIn(Sub()
                       Using card As New ManagerEditForm(_managerId, False)
                           AddHandler card.Shown, Sub() card.btnOk.PerformClick()
                           ProcedureJobTests.ClosingWindows(Sub() card.ShowDialog(), Sub(f) If f IsNot card Then f.Close())
                       End Using
                   End Sub)

        Efir.PostEfirMessage(_managerId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy), info.Debtor.Id)
        Dim form = Application.OpenForms.OfType(Of GALRIRIX.EfirLib.BrowserForm)().Single()
        Try
            Dim vault = form.Controller.ParamsVault
            Assert.Equal("Сообщение о введении процедуры", vault.GetDataByParamName("MessageType"))
            Assert.Equal({"ООО Эфир " & _mark, "", "", ""}, {"ShortName", "okpo", "OrganizationCategory", "login"}.Select(Function(key) vault.GetDataByParamName(key)))
        Finally
            form.Close()
        End Try
    End Sub

    ' A company creditor typed into the claim card (its mapper, CreditorContactMapper.ApplyCreditor):
    ' the contact is stored under its name, and the claim with it.
    <Fact>
    Public Sub CompanyCreditorOfTheClaimCardIsStored()
        Dim info = Register("ООО Должник " & _mark)
        Dim contactId = TypedCompanyCreditor(info.ManProcId, "ООО Кредитор " & _mark)
        Dim stored = DataAccess.Fill(New DataTable(), "SELECT c.lastname, cc.claim_sum FROM CreditorClaim cc JOIN CreditorRegistry r ON r.registry_id = cc.registry_id " &
                                     "JOIN Contact c ON c.contact_id = r.contact_id WHERE r.contact_id = @p0", Nothing, contactId).Rows.Cast(Of DataRow)().Single()
        Assert.Equal({CObj("ООО Кредитор " & _mark), 1000D}, {stored(0), CDec(stored(1))})
    End Sub

    ' A citizen creditor typed into the claim card (CreditorContactMapper.ApplyCreditor), then
    ' opened and saved again as the card sends it back: the contact keeps its actual address and
    ' its passport's issuer as typed.
    <Fact>
    Public Sub CitizenCreditorOfTheClaimCardKeepsItsAddressAndIssuer()
        Dim page = "{""Тип"":""natural"",""Фамилия"":""Кредиторов " & _mark & """,""Имя"":""Иван"",""Паспорт"":{""Серия"":""2800"",""Номер"":""123456"",""Кем_выдан"":{""текст"":""ОВД г. Твери""}}," &
                   """Адрес"":{""Фактический"":{""City"":""г. Тверь"",""Street"":""ул. Мира, 5""},""Почтовый"":{}}}"
        Dim contacts As New ContactDS()
        Dim contact = ContactBO.NewContactRow(contacts)
        CreditorContactMapper.ApplyCreditor(contact, Nothing, JsonConvert.DeserializeObject(Of КредиторФЛ)(page))
        contacts.Contact.AddContactRow(contact)
        Dim contactId = ContactBO.Create(contacts)
        Dim opened = ContactBO.GetById(contactId)
        Dim sent = JsonConvert.SerializeObject(CreditorContactMapper.BuildCreditor(opened.Contact(0)))
        CreditorContactMapper.ApplyCreditor(opened.Contact(0), Nothing, JsonConvert.DeserializeObject(Of КредиторФЛ)(sent))
        ContactBO.Update(opened, opened.Contact(0))
        Dim stored = DataAccess.Fill(New DataTable(), "SELECT city, a_address, passport_given FROM Contact WHERE contact_id = @p0", Nothing, contactId).Rows(0)
        Assert.Equal({CObj("г. Тверь"), "ул. Мира, 5", "ОВД г. Твери"}, stored.ItemArray)
    End Sub

    ' The meetings' section of a registered procedure with no meeting opens on a blank meeting; the
    ' first meeting created there is stored and listed, and its notice list and members hold the
    ' company creditor of the claim card (no first name, no postal address).
    <Fact>
    Public Sub FirstMeetingIsCreatedWithTheCompanyCreditor()
        Dim info = Register("ООО Собрание " & _mark)
        Dim contactId = TypedCompanyCreditor(info.ManProcId, "ООО Участник " & _mark)
        Dim controller = MeetingsSection(info)
        Assert.Equal("{}", controller.GetCurrentAssemblyJson())

        Dim id = Guid.NewGuid()
        controller.CreateNewAssembly("{""idСобрания"":""" & id.ToString() & """,""видСобрания"":""очное"",""датаСобрания"":""2025-03-10T10:00:00""," &
                   """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                   """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                   """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false},""адресСобрания"":{""полныйАдрес"":""г. Тверь, ул. Мира, 1""}}")
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Assembly WHERE manproc_id = @p0", Nothing, info.ManProcId)))
        Assert.Contains(id.ToString(), controller.GetAssemblyListByType())

        For Each list In {controller.GetCreditorsForNotification("""2025-03-10T00:00:00"""), controller.GetCreditorsForMembers("""2025-03-10T00:00:00""")}
            Dim member = JArray.Parse(list).Single()
            Assert.Equal({contactId.ToString(), "ООО Участник " & _mark}, {member("id").ToString(), member("name").ToString()})
        Next
    End Sub

    ' The contacts' import from 1C (MainMenuController.ImportContactsFrom1C) of a counterparty with
    ' no address, then the contacts' export: the file holds it.
    <Fact>
    Public Sub ContactImportedFrom1CWithoutAddressIsExported()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        infobase.Tables.Add("Справочник.Банки").Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("Адрес"), New DataColumn("Телефоны"), New DataColumn("КоррСчет")})
        infobase.Tables.Add("Справочник.РасчетныеСчета").Columns.AddRange({New DataColumn("Код"), New DataColumn("Номер"), New DataColumn("БанкОрганизации")})
        infobase.Tables.Add("Перечисление.ЮрФизЛицо").Columns.Add("Имя")
        infobase.Tables(2).Rows.Add("ЮрЛицо")
        Dim agents = infobase.Tables.Add("Справочник.Контрагенты")
        For Each column In {"Код", "Наименование", "ПолнНаименование", "ПочтовыйАдрес", "ЮридическийАдрес", "Телефоны", "ОсновнойСчет", "ВидКонтрагента", "ИНН"}
            agents.Columns.Add(column)
        Next
        Dim name = "ООО Импорт " & _mark
        agents.Rows.Add("000001", name, name, "", "", "", "Справочник.РасчетныеСчета:", "Перечисление.ЮрФизЛицо:ЮрЛицо", "")
        infobase.WriteXml(IO.Path.Combine(folder, "infobase.xml"), XmlWriteMode.WriteSchema)
        Environment.SetEnvironmentVariable("V1CENTERPRISE_INFOBASE", folder)
        Dim import As New ContactImportFrom1C()
        Using owner As New Form()
            ProcedureJobTests.ClosingWindows(Sub() Assert.True(import.Import(owner)), running:=Function() import.ProcArgs.State = GALRIRIX.Common.Sys.State.Started)
        End Using
        Dim imported = ContactBO.GetAll("lastname = '" & name & "'").Contact.Single()

        Dim home As New ContactExport.Home()
        home.EconomicItems.Add(New ContactExport.Organization(imported))
        Dim file = IO.Path.Combine(folder, "contacts.xml")
        Call New GALRIRIX.Economic.Subjects.ExporterToXMLFile(home, file).Do()
        Assert.Contains(name, IO.File.ReadAllText(file, Text.Encoding.Default))
        ContactBO.Delete(imported.contact_id)
    End Sub

    ' A citizen's debtor card of a registered citizen saved with OK: it closes, its row saved.
    <Fact>
    Public Sub CitizensDebtorCardClosesWithItsRowSaved()
        Dim ri As New Guid("0000000a-0000-0000-0000-000000000000")
        Dim info = Register("Гражданин " & _mark, ri)
        Assert.Empty(SaveDebtorCard(info.ManProcId, Sub(card)
                                                        card.tbPhysicalLastName.Text = "Гражданинов"
                                                        card.tbPhysicalFirstName.Text = "Иван"
                                                        card.tbPhysicalINN.Text = "690100000047"
                                                    End Sub))
        Dim saved = DataAccess.Fill(New DataTable(), "SELECT name, inn FROM Deptor WHERE deptor_id = @p0", Nothing, info.Debtor.Id).Rows(0)
        Assert.Equal({"Гражданинов Иван", "690100000047"}, {CStr(saved(0)), CStr(saved(1))})
    End Sub

    ' "Итоги" of the accounting after a bank statement imported (FormLoadingBankStatement) into a
    ' group opened with a start balance: the balance counts the balance and both movements.
    <Fact>
    Public Sub TotalsShowTheBalanceOfAnImportedStatement()
        Dim info = Register("ООО Счёт " & _mark)
        Dim own = "40702810" & Guid.NewGuid().ToString("N").Substring(0, 12)
        DataAccess.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account) VALUES (@p0, @p1, @p2)", Nothing, Guid.NewGuid(), info.Debtor.Id, own)
        Dim accounts As New AccountDS()
        Dim account = AccountBO.NewAccountRow(accounts)
        account.manproc_id = info.ManProcId
        account.account_group = CInt(GARTARO.Domain.AccountingGroupsEnum.DeptorAccount)
        accounts.Account.AddAccountRow(account)
        AccountBO.Create(accounts, 100D)
        EstateAccountingJobTests.ImportStatement(info.ManProcId, own)

        Dim view As New GALRIRIX.Common.UI.Base.BaseView()
        view.State = New GartaroState(view) With {.ProcedureID = _procedureId, .DebtorID = info.Debtor.Id}
        GartaroState.Manager_ID = _managerId
        Dim program As New EstateAccountingJobTests.ProgramView(view)
        Dim balance = New AccountSummaryView(New GALRIRIX.Common.UI.Base.BaseView()).BalanceDataSource
        Assert.Equal({700D, 700D}, balance.Select(Function(b) b.DebtorBalanceValue))
    End Sub

End Class
