' Tests that drive the registration, setup, log and mail code against the fixture's database and
' check what the program reads back. The constructor inserts a manager row under a fresh id and
' sets GartaroState.CurrentUser, whose id the registration calls pass on. The registration tests
' follow one order: temp records, ids copied into the court info, save, then
' ManagerProcedureSetup. Tests that show windows wrap the call in
' ProcedureJobTests.ClosingWindows, and the letter test switches a global log setting off around
' its form and restores it.
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GARTARO.Data.CS.ProcedureRegister
Imports Npgsql

' What the program's screens read from rows the program itself makes: a registered procedure
' and its debtor, a letter, a log entry of a user who is gone.
Public Class DataLayerJobTests
    Implements IClassFixture(Of DatabaseFixture)

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test gets its own manager id and
    ''' manager row.
    ''' </summary>
    Private ReadOnly _managerId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        ' The INN is "77" plus the tick count modulo 10^10, padded to ten digits, giving twelve
        ' characters that change between runs; ticks ending in ...0000012345 give "770000012345".
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn) VALUES (@p0, 'Орлов', 'Иван', 'Ильич', TRUE, @p1)",
                           Nothing, _managerId, "77" & (DateTime.Now.Ticks Mod 10000000000L).ToString("0000000000"))
        ' CurrentUser is shared static state, and the registration tests read its Id when saving.
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = Guid.NewGuid()}
    End Sub

    ' Registered as ProcedureRegistrar does it, with a fee entered, then set up (ManagerProcedureSetup):
    ' the fee's current claims are committed (another connection reads them) and the connection takes a
    ' new transaction; the procedure card's and the debtor card's unguarded columns read; reopening
    ' writes an empty close date.
    <Fact>
    Public Sub RegisteredProcedureIsSetUpAndReads()
        Dim bo As New ProcedureRegisterBO(DBCommon.g_Connection, _managerId)
        Dim info As New CourtProcedureInfo With {.ManagerId = _managerId, .ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs),
            .OrderNumber = "А40-5/2024", .OrderDate = "21.01.2024", .FinishDate = "16.04.2024", .Debtor = New CourtDebtorInfo With {.ShortName = "ООО Заря", .Inn = "7701000005"}}
        ' UpdateTempRecordsId binds the records CreateTempRecords made to info, and the returned
        ' temp carries the debtor and procedure ids that the rest of the test uses.
        Dim temp = bo.UpdateTempRecordsId(info, bo.CreateTempRecords(_managerId))
        ' Both ids must be copied into info before UpdateDebtorAndSaveProcedure, which is given
        ' only info.
        info.Debtor.Id = temp.DebtorId
        info.ManProcId = temp.ManProcId
        bo.UpdateDebtorAndSaveProcedure(info, False, GartaroState.CurrentUser.Id)
        Dim procedures = ManagerProcedureBO.GetByManProcId(info.ManProcId)
        ' The fee must be stored before setup runs; the next test skips this step and gets the
        ' same claims with a sum of 0.
        procedures.ManagerProcedure(0).managerfee = 30000D
        ManagerProcedureBO.Update(procedures)

        ' The order date 21.01.2024 and finish date 16.04.2024 span January through April, the
        ' four months whose claims are counted below.
        Call New ManagerProcedureSetup(temp).Execute()

        ' A separate connection sees only committed rows, so a count of 4 here shows that setup
        ' committed its claims rather than leaving them in the shared connection's open
        ' transaction.
        Using other As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            other.Open()
            Using count As New NpgsqlCommand("SELECT COUNT(*) FROM CreditorClaim WHERE manproc_id = @p0", other)
                count.Parameters.AddWithValue("p0", info.ManProcId)
                Assert.Equal(4L, CLng(count.ExecuteScalar()))
            End Using
        End Using
        ' Beginning a transaction checks that setup left the connection able to start one, and the
        ' rollback at once keeps it from touching the reads below.
        DB.g_Connection.BeginTransaction().Rollback()
        Dim procedure = ManagerProcedureBO.GetByManProcId(info.ManProcId).ManagerProcedure(0)
        ' Both text columns of a freshly registered procedure must read back as empty strings.
        Assert.Equal({"", ""}, {procedure.appeals, procedure.measure})
        Dim debtor = DeptorBO.GetById(temp.DebtorId).Deptor(0)
        ' Each flag is read through StringDBValue and converted by CBool, and the OrElse chain
        ' fails the assert if any one of the three is true.
        Assert.False(CBool(DBCommon.StringDBValue(debtor, "sex")) OrElse CBool(DBCommon.StringDBValue(debtor, "is_employable")) OrElse CBool(DBCommon.StringDBValue(debtor, "is_pensioner")))
        Assert.Equal("", debtor.previous_fio_list)
        ' An empty Date? must be written as SQL NULL, which the raw scalar read checks with
        ' IsDBNull.
        ManagerProcedureBO.UpdateGARTAROProcedureCloseDate(info.ManProcId, New Date?())
        Assert.True(IsDBNull(DataAccess.ExecuteScalar("SELECT close_date FROM ManagerProcedure WHERE manproc_id = @p0", Nothing, info.ManProcId)))
    End Sub

    ' The same, with no fee entered: each of its four months still gets its current claim, of 0.
    <Fact>
    Public Sub RegisteredProcedureWithoutFeeGetsZeroClaims()
        Dim bo As New ProcedureRegisterBO(DBCommon.g_Connection, _managerId)
        Dim info As New CourtProcedureInfo With {.ManagerId = _managerId, .ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs),
            .OrderNumber = "А40-6/2024", .OrderDate = "21.01.2024", .FinishDate = "16.04.2024", .Debtor = New CourtDebtorInfo With {.ShortName = "ООО Рассвет", .Inn = "7701000006"}}
        Dim temp = bo.UpdateTempRecordsId(info, bo.CreateTempRecords(_managerId))
        info.Debtor.Id = temp.DebtorId
        info.ManProcId = temp.ManProcId
        bo.UpdateDebtorAndSaveProcedure(info, False, GartaroState.CurrentUser.Id)

        ProcedureJobTests.ClosingWindows(Sub() Call New ManagerProcedureSetup(temp).Execute())

        Dim claims = CreditorClaimBO.GetAllByManProcId(info.ManProcId, False).CreditorClaim
        ' Each of the four month claims still exists, and with no fee entered each has a sum of
        ' 0D.
        Assert.Equal({0D, 0D, 0D, 0D}, claims.Select(Function(c) c.claim_sum))
    End Sub

    ' The same with a finish date and no order date: with no start, no fee claims are made.
    <Fact>
    Public Sub RegisteredProcedureWithoutStartGetsNoClaims()
        Dim bo As New ProcedureRegisterBO(DBCommon.g_Connection, _managerId)
        ' With an empty order date the procedure has no start, so setup makes no fee claims even
        ' though a finish date is given.
        Dim info As New CourtProcedureInfo With {.ManagerId = _managerId, .ProcedureType = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs),
            .OrderNumber = "А40-7/2024", .OrderDate = "", .FinishDate = "16.04.2024", .Debtor = New CourtDebtorInfo With {.ShortName = "ООО Восход", .Inn = "7701000007"}}
        Dim temp = bo.UpdateTempRecordsId(info, bo.CreateTempRecords(_managerId))
        info.Debtor.Id = temp.DebtorId
        info.ManProcId = temp.ManProcId
        bo.UpdateDebtorAndSaveProcedure(info, False, GartaroState.CurrentUser.Id)

        ProcedureJobTests.ClosingWindows(Sub() Call New ManagerProcedureSetup(temp).Execute())

        Assert.Empty(CreditorClaimBO.GetAllByManProcId(info.ManProcId, False).CreditorClaim)
    End Sub

    ' The action log (MainMenuController's ShowUserDialog) opens on an entry whose user was deleted:
    ' its operator is empty.
    <Fact>
    Public Sub ActionLogShowsAnEntryOfADeletedUser()
        Dim userId = Guid.NewGuid()
        ' The login is built from the id's 32-hex-digit "N" form, which keeps it unique across
        ' runs.
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel) VALUES (@p0, @p1, 2)", Nothing, userId, "gone-" & userId.ToString("N"))
        Dim contacts As New ContactDS()
        Dim contact = ContactBO.NewContactRow(contacts)
        contact.lastname = "Журналов " & userId.ToString("N")
        contacts.Contact.AddContactRow(contact)
        ContactBO.FillContactFullName(contacts)
        Dim logs As New LogsController()
        ' The entry is saved while the user still exists; deleting the user afterwards leaves a
        ' Logs row whose user_id matches no UserList row.
        logs.AddLogsToRow(contact, "Создана запись ", contact.lastname, userId, Guid.Empty)
        logs.SaveLogsToDB(Nothing)
        DataAccess.Execute("DELETE FROM UserList WHERE user_id = @p0", Nothing, userId)
        Try
            Using form As New ActionLogForm()
                ' Find searches all child controls, and Single fails unless exactly one control is
                ' named DataGridView1; the grid's source is a BindingSource of ActionLogInfo
                ' items.
                Dim shown = CType(CType(form.Controls.Find("DataGridView1", True).Single(), DataGridView).DataSource, BindingSource)
                Assert.Equal("", shown.Cast(Of ActionLogInfo)().Single(Function(i) i.Описание = contact.lastname).Оператор)
            End Using
        Finally
            ' The user row is already gone, so the entries are removed by user_id whether or not
            ' the assert passed.
            DataAccess.Execute("DELETE FROM Logs WHERE user_id = @p0", Nothing, userId)
        End Try
    End Sub

    ' A letter written as MailOutGenerator writes one (no envelope set in the settings) and put in a
    ' postal registry: the registry's card gives it the 20 g and the C4 envelope and saves them.
    <Fact>
    Public Sub NewLetterTakesTheRegistrysDefaults()
        Dim deptors As New DeptorDS()
        Dim deptor = DeptorBO.NewDeptorRow(deptors)
        deptor.name = "ООО Почта"
        deptors.Deptor.AddDeptorRow(deptor)
        DeptorBO.Create(deptors)
        Dim procedures As New ManagerProcedureDS()
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures)
        procedure.manager_id = _managerId
        procedure.deptor_id = deptor.deptor_id
        procedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs)
        procedures.ManagerProcedure.AddManagerProcedureRow(procedure)
        Dim manProcId = ManagerProcedureBO.Create(procedures)
        Dim letters As New MailOutDS()
        Dim row = MailOutBO.NewMailOutRow(letters)
        DBCommon.SetDbValue(row, "manproc_id", manProcId, DBCommon.DBTypeEnum.DbGuid)
        DBCommon.SetDbValue(row, "send_date", Date.Today, DBCommon.DBTypeEnum.DbDate)
        DBCommon.SetDbValue(row, "mail_number", MailOutBO.GetNextMailNumber(manProcId, Nothing), DBCommon.DBTypeEnum.DbString)
        DBCommon.SetDbValue(row, "sender", "ПАО Банк", DBCommon.DBTypeEnum.DbString)
        ' An empty envelope type is stored, as MailOutGenerator writes it when the settings give
        ' none.
        DBCommon.SetDbValue(row, "type_envelope", "", DBCommon.DBTypeEnum.DbString)
        letters.MailOut.AddMailOutRow(row)
        MailOutBO.Create(letters)
        Dim letter = MailOutBO.GetByManProcId(manProcId).MailOut.Single()
        Assert.Equal({"", ""}, {letter.type_envelope, letter.russian_post_id})
        Assert.False(letter.is_return)
        Dim registryId = Guid.NewGuid()
        ' The registry's own envelope type is also empty, so the card cannot copy a value from it.
        DataAccess.Execute("INSERT INTO MailRegistry (registry_id, manproc_id, registry_number, registry_name, notes, no_return, type_envelope, type_payment, type_notification, russian_post_id, russian_post_batch_amount, russian_post_batch_name) " &
                           "VALUES (@p0, @p1, '1', 'Реестр', '', 0, '', 'stamp', 'simple_notice', '', 0, '')", Nothing, registryId, manProcId)
        ' The letter is tied to the registry by a raw update, without going through MailOutBO.
        DataAccess.Execute("UPDATE MailOut SET mail_registry_id = @p0 WHERE mail_id = @p1", Nothing, registryId, letter.mail_id)
        Dim saveLog = Settings.Instance.ASaveLog
        ' ASaveLog is global, so its old value is kept and restored in Finally even if the card
        ' throws.
        Settings.Instance.ASaveLog = False
        Try
            Using card As New MailIn.MailRegistryPropsForm(manProcId, registryId, Guid.Empty, False, False)
                ProcedureJobTests.ClosingWindows(Sub() card.Show())
                ' The date is typed into the masked box as text in the current culture's short
                ' date format.
                card.Controls.Find("mtbSendDate", True).Single().Text = New Date(2025, 5, 6).ToShortDateString()
                ProcedureJobTests.ClosingWindows(Sub() CType(card.Controls.Find("btnOk", True).Single(), Button).PerformClick())
            End Using
        Finally
            Settings.Instance.ASaveLog = saveLog
        End Try
        Dim saved = MailOutBO.GetByManProcId(manProcId).MailOut.Single()
        Assert.Equal({"20", "C4"}, {saved.weight.ToString(), saved.type_envelope})
    End Sub

End Class
