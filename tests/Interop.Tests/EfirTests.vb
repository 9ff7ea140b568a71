Imports System.Collections.Generic
Imports GALRIRIX.GARTARO.Interop

''' <summary>The lot text of the trade message (Efir.GetLotInfo, as PostTradeMessage builds it), and the robot that a message opens.</summary>
Public Class EfirTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' The robot's open window, from Application.OpenForms reached through the form's base type:
    ' this project has no reference to Windows Forms.
    Private Shared Function OpenRobot() As GALRIRIX.EfirLib.BrowserForm
        Dim windows As IEnumerable = GetType(GALRIRIX.EfirLib.BrowserForm).BaseType.Assembly.GetType("System.Windows.Forms.Application").GetProperty("OpenForms").GetValue(Nothing)
        Return windows.OfType(Of GALRIRIX.EfirLib.BrowserForm)().Single()
    End Function

    ''' <summary>A bidding whose trade start, application dates and platform are not set yet gets blanks in their place.</summary>
    <Fact>
    Public Sub BiddingWithoutDatesGetsBlanks()
        Dim lot As New Dictionary(Of String, Object) From {
            {"Наименование", "Станок"}, {"Начальная_цена", "1000"}, {"Размер_задатка", "10"}, {"Размер_задатка_ед", "%"},
            {"Шаг_аукциона", "5"}, {"Шаг_аукциона_ед", "%"}, {"Порядок_ознакомления", "по записи"}, {"Точный_адрес", ""}}
        Dim bidding As New Dictionary(Of String, Object) From {{"Лоты", New Object() {lot}}}

        Dim text = Efir.GetLotInfo(bidding, "", "г. Тверь")

        Assert.Contains("лот № 1: Станок, начальная цена продажи: 1000 руб.", text)
        Assert.Contains("Дата и время начала представления предложений о цене: __.__._____ в __:__", text)
        Assert.Contains("начало __.__._____ в __:__, окончание __.__._____ в __:__", text)
    End Sub

    ''' <summary>
    ''' «Добавить должника» for a debtor whose INN is not filled in yet opens the robot with the
    ''' legal-person configuration, not with the one of the debtor posted before.
    ''' </summary>
    <Fact>
    Public Sub DebtorWithoutInnGetsTheLegalPersonRobot()
        Dim managerId = Guid.NewGuid(), personId = Guid.NewGuid(), firmId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, efir_login, efir_pswd) VALUES (@p0, 'Робов', 'Иван', 'Петрович', 'robov', 'secret')", Nothing, managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, inn) VALUES (@p0, 'Иванов Иван Иванович', '771234567890'), (@p1, 'ООО Новая', NULL)", Nothing, personId, firmId)

        Dim configs As New List(Of String)
        For Each deptorId In {personId, firmId}
            Efir.CreateNewDeptor(managerId, deptorId, Guid.Empty)
            Dim form = OpenRobot()
            configs.Add(form.Controller.ConfigName)
            CObj(form).Close()
        Next

        Assert.Equal({"ActionConfigPhysical.xml", "ActionConfig.xml"}, configs)
    End Sub

    ''' <summary>The notice of a creditor's claim sends the claim's ground as its ground, not the claim's text.</summary>
    <Fact>
    Public Sub DemandNoticeSendsTheClaimsGround()
        Dim managerId = Guid.NewGuid(), deptorId = Guid.NewGuid(), procedureId = Guid.NewGuid(), manprocId = Guid.NewGuid()
        Dim registryId = Guid.NewGuid(), claimId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, efir_login, efir_pswd) VALUES (@p0, 'Робов', 'Иван', 'Петрович', 'robov', 'secret')", Nothing, managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, inn) VALUES (@p0, 'ООО Ромашка', '7701234567')", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, 'Наблюдение')", Nothing, procedureId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, verdict_id, closed) VALUES (@p0, @p1, @p2, @p3, 'А40-1/2024', FALSE)", Nothing, manprocId, managerId, deptorId, procedureId)
        Dim contacts As New ContactDS()
        contacts.Contact.AddContactRow(ContactBO.NewContactRow(contacts))
        contacts.Contact(0).shortname = "ПАО Банк"
        Dim contactId = ContactBO.Create(contacts)
        DataAccess.Execute("INSERT INTO CreditorRegistry (registry_id, manproc_id, contact_id, creditor_no, number_line, queue, part) VALUES (@p0, @p1, @p2, 1, 1, 3, 1)", Nothing, registryId, manprocId, contactId)
        DataAccess.Execute("INSERT INTO CreditorClaim (claim_id, registry_id, manproc_id, claim_sum, claim, reason) VALUES (@p0, @p1, @p2, 1000, 'Возврат кредита', 'Кредитный договор № 1')", Nothing, claimId, registryId, manprocId)

        Efir.PostDemandMessage(managerId, procedureId, deptorId, claimId, contactId)
        Dim form = OpenRobot()
        Dim ground = form.Controller.ParamsVault.GetDataByParamName("DemandReson")
        CObj(form).Close()

        Assert.Equal("Кредитный договор № 1", ground)
    End Sub

End Class
