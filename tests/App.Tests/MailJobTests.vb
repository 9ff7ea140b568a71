Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Reports.BO

' The mail's jobs: a postal registry made of outgoing letters, the journals and a registry printed,
' a deleted letter's log entry, the mail group's first section. The section controllers can't be
' built under Mono (their constructor reaches the WPF main window): each test goes through what
' their commands call.
Public Class MailJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _debtor As String = "ООО Почтовик " & Guid.NewGuid().ToString("N")

    Public Sub New(ByVal fixture As DatabaseFixture)
        Dim procedureId = Guid.NewGuid(), managerId = Guid.NewGuid(), deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name, managertitle) VALUES (@p0, @p1, 'Конкурсный управляющий')", Nothing, procedureId, "Процедура " & procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Сидоров', 'Олег', 'Ильич', TRUE)", Nothing, managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex, post_index) VALUES (@p0, @p1, 0, '170000')", Nothing, deptorId, _debtor)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed) VALUES (@p0, @p1, @p2, @p3, FALSE)", Nothing, _manProcId, managerId, deptorId, procedureId)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = Guid.NewGuid()}
    End Sub

    ' An outgoing letter as its card (DictionaryMeasureDialog) stores it.
    Private Function NewLetter(ByVal number As String, ByVal addressee As String) As MailOutDS.MailOutRow
        Dim ds As New MailOutDS()
        Dim letter = MailOutBO.NewMailOutRow(ds)
        letter.manproc_id = _manProcId
        letter.mail_number = number
        letter.sender = addressee
        letter.sender_address = "г. Тверь, ул. Советская, " & number
        letter.document_name = "Уведомление о введении процедуры"
        letter.send_date = Date.Today
        letter.is_return = False
        letter.declared_amount = 0
        letter.weight = 20
        letter.type_envelope = "C4"
        letter.post_track_number = String.Empty
        letter.russian_post_id = String.Empty
        ds.MailOut.AddMailOutRow(letter)
        MailOutBO.Create(ds)
        Return letter
    End Function

    Private Function Letters() As MailOutDS.MailOutRow()
        Return MailOutBO.GetByManProcId(_manProcId).MailOut.ToArray()
    End Function

    ' The newest page of a print in the temporary folder (report_<ticks>.html).
    Friend Shared Function Printed(ByVal report As String) As String
        Dim page = Directory.GetFiles(Settings.Instance.TempFolder, report & "_*.html").OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).LastOrDefault()
        Assert.NotNull(page)
        Return File.ReadAllText(page)
    End Function

    ' "Реестр писем" on the selected outgoing letters: a registry of both opens in its card, which
    ' saves its name and date with its two letters; letters already in a registry make none again.
    ' (The card reads its dates as a Russian Windows writes them.)
    <Fact>
    Public Sub OutgoingLettersMakeAPostalRegistry()
        NewLetter("1", "ФНС России")
        NewLetter("2", "ПАО Банк")
        Dim registry = Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        Dim saveLog = Settings.Instance.ASaveLog, culture = Threading.Thread.CurrentThread.CurrentCulture
        Settings.Instance.ASaveLog = False
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
        Try
            Using card As New MailIn.MailRegistryPropsForm(_manProcId, Guid.Empty, registry, True)
                ProcedureJobTests.ClosingWindows(Sub() card.Show())
                Assert.Equal("1", card.Controls.Find("txtRegistryNumber", True).Single().Text)
                Assert.Equal(2, card.Controls.Find("DataGridView1", True).OfType(Of DataGridView)().Single().Rows.Count)
                card.Controls.Find("txtDocumentName", True).Single().Text = "Заказные кредиторам"
                card.Controls.Find("mtbSendDate", True).Single().Text = "06.05.2025"
                ProcedureJobTests.ClosingWindows(Sub() CType(card.Controls.Find("btnOk", True).Single(), Button).PerformClick())
            End Using
        Finally
            Settings.Instance.ASaveLog = saveLog
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim saved = MailRegistryBO.GetById(_manProcId, registry.registry_id).MailRegistry.Single()
        Assert.Equal({"Заказные кредиторам", "2"}, {saved.registry_name, saved("mail_count").ToString()})
        Assert.Equal(New Date(2025, 5, 6), saved.send_date)
        Assert.Equal({"1", "2"}, MailOutBO.GetMailByMailRegistryID(_manProcId, registry.registry_id).MailOut.Select(Function(l) l.mail_number).OrderBy(Function(n) n))
        Assert.Null(Cases.MailOutController.MakeMailRegistry(_manProcId, Letters()))
    End Sub

    ' "Создать файл для загрузки на сайт Почты России" in a registry's card whose name was cleared:
    ' the save fails, so the card stays open and no file is asked for.
    <Fact>
    Public Sub PostFileIsNotAskedForWhenTheRegistryFailsToSave()
        NewLetter("3", "ФНС России")
        Dim registry = Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        Using card As New MailIn.MailRegistryPropsForm(_manProcId, registry.registry_id, GartaroState.CurrentUser.Id, False, False)
            ProcedureJobTests.ClosingWindows(Sub() card.Show())
            card.Controls.Find("txtDocumentName", True).Single().Text = String.Empty
            ProcedureJobTests.ClosingWindows(Sub() CType(card.Controls.Find("btnGeneratePrMail", True).Single(), Button).PerformClick())
            Assert.Equal(DialogResult.None, card.DialogResult)
            Assert.False(card._isBatchSubmitted)
        End Using
    End Sub

    ' A registry's card for a manager who has entered his postal portal's logins while the portal
    ' can't be reached: the post offices aren't loaded, and "OK" still saves the registry and closes
    ' the card.
    <Fact>
    Public Sub RegistryIsSavedWhenThePostOfficesFailToLoad()
        NewLetter("4", "ФНС России")
        Dim registry = Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        Dim managerId = Guid.NewGuid(), manager = GartaroState.Manager_ID, saveLog = Settings.Instance.ASaveLog, culture = Threading.Thread.CurrentThread.CurrentCulture
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, russian_post_login, russian_post_password, russian_post_token) VALUES (@p0, 'Сидоров', 'Олег', 'Ильич', TRUE, 'sidorov', 'пароль', 'токен')", Nothing, managerId)
        GartaroState.Manager_ID = managerId
        Settings.Instance.ASaveLog = False
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ru-RU")
        Try
            Using card As New MailIn.MailRegistryPropsForm(_manProcId, registry.registry_id, GartaroState.CurrentUser.Id, False, False)
                ProcedureJobTests.ClosingWindows(Sub() card.Show())
                card.Controls.Find("txtDocumentName", True).Single().Text = "Заказные в налоговую"
                ProcedureJobTests.ClosingWindows(Sub() CType(card.Controls.Find("btnOk", True).Single(), Button).PerformClick())
                Assert.Equal(DialogResult.OK, card.DialogResult)
            End Using
        Finally
            GartaroState.Manager_ID = manager
            Settings.Instance.ASaveLog = saveLog
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' "Печать" in each mail section prints its journal of the selected records.
    <Fact>
    Public Sub EachJournalIsPrinted()
        NewLetter("7", "Росреестр")
        Dim incoming As New MailDS()
        Dim letter = MailInBO.NewMailInRow(incoming)
        letter.manproc_id = _manProcId
        letter.mail_number = "3"
        letter.sender = "Арбитражный суд"
        letter.document_name = "Определение о принятии заявления"
        incoming.MailIn.AddMailInRow(letter)
        MailInBO.Create(incoming)
        For Each kind In {MailOtherDS.document_enum.agreement, MailOtherDS.document_enum.order, MailOtherDS.document_enum.other}
            Using dialog As New MailIn.MailOtherDialog(_manProcId, Guid.Empty, kind, Guid.Empty, False)
                dialog.Show()
                dialog.txtDocumentName.Text = "Документ " & kind.ToString()
                dialog.btnOk.PerformClick()
            End Using
        Next
        Dim documents = Function(kind As MailOtherDS.document_enum) MailOtherBO.GetByFilter(_manProcId, kind, "", New Object() {}).MailOther.ToList()

        ProcedureJobTests.ClosingWindows(Sub()
                                             ReportBO.PrintMailInList(MailInBO.GetByManProcId(_manProcId).MailIn.ToList())
                                             Assert.Contains("Определение о принятии заявления", Printed("MailInList"))
                                             ReportBO.PrintMailOutList(Letters())
                                             Assert.Contains("Росреестр", Printed("MailOutList"))
                                             ReportBO.PrintMailAgreementList(MailAgreementBO.GetByFilter(_manProcId, "", New Object() {}).MailAgreement.ToList(), _debtor)
                                             Assert.Contains("Документ agreement", Printed("MailAgreementList"))
                                             ReportBO.PrintMailOrderList(documents(MailOtherDS.document_enum.order).Select(Function(d) MailOrderBO.GetById(d.mail_id).MailOrder(0)).ToList())
                                             Assert.Contains("Документ order", Printed("MailOrderList"))
                                             ReportBO.PrintMailOtherList(documents(MailOtherDS.document_enum.other))
                                             Assert.Contains("Документ other", Printed("MailOtherList"))
                                         End Sub)
    End Sub

    ' "Печать реестра" in the postal registries prints the letters of the selected registry.
    <Fact>
    Public Sub RegistryIsPrinted()
        NewLetter("12", "УФССП России")
        Dim registry = Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        ProcedureJobTests.ClosingWindows(Sub() ReportBO.PrintMailRegistry(_manProcId, registry, "_mail_no", "MailOutReestr", "Реестр №1", False, Guid.Empty, "doc"))
        Dim page = Printed("MailOutReestr")
        Assert.Contains("УФССП России", page)
        Assert.Contains("г. Тверь, ул. Советская, 12", page)
        Assert.Contains(_debtor, page)
    End Sub

    ' A letter deleted from its section leaves its "Удалена запись" entry in the change log.
    <Fact>
    Public Sub DeletedLetterLeavesItsLogEntry()
        Dim letter = NewLetter("5", "Пенсионный фонд")
        MailDocumentController.LogDeleted(_manProcId, Letters())
        MailOutBO.Delete(letter.mail_id)
        Assert.Empty(Letters())
        Dim entry = DataAccess.ExecuteScalar("SELECT act_event || ': ' || description FROM Logs WHERE id_record = @p0", Nothing, letter.mail_id)
        Assert.Equal("Удалена запись: № 5 Уведомление о введении процедуры, дата: " & Date.Today.ToShortDateString(), entry)
    End Sub

    ' Each group of the menu opens, on its first click, its first section: the mail group the
    ' incoming mail.
    <Fact>
    Public Sub GroupsOpenOnTheirFirstSection()
        Dim state As New GartaroState(New GALRIRIX.Common.UI.Base.BaseView())
        Assert.Equal("MailInSection", state.CurrentMailMode)
        Dim groups = {"ActionSection", "ContactSection", "RegistrySection", "RegistryCurSection", "RegistryBuildingsSection", "MailSection", "AccountingSection", "AnalyticsSection"}
        Dim modes = {state.ActionSectionMode, state.CurrentRegistryContact, state.CurrentREstrClaimContact, state.CurrentREstrClaimCur,
                     state.CurrentREstrClaimBuild, state.CurrentMailMode, state.CurrentAccountingMode, state.CurrentAnalyticsMode}
        Assert.Equal(groups, modes.Select(Function(mode) SectionCatalog.GetSectionName(mode)))
    End Sub

    ' An agreement's file in the correspondence's folder of agreements shows in its dialog, and the
    ' agreement saved is marked as having a file.
    <Fact>
    Public Sub AgreementKeepsItsFiles()
        Dim agreement As Guid
        Using dialog As New MailIn.MailOtherDialog(_manProcId, Guid.Empty, MailOtherDS.document_enum.agreement, Guid.Empty, False)
            dialog.Show()
            dialog.txtDocumentName.Text = "Договор хранения"
            dialog.btnOk.PerformClick()
        End Using
        agreement = MailAgreementBO.GetByFilter(_manProcId, "", New Object() {}).MailAgreement.Single().mail_id
        Dim folder = Correspondence.MailFolderLocator.GetOrCreateMailFolder(_manProcId, agreement, DBCommon.MailTypeEnum.Contract, True)
        File.WriteAllText(Path.Combine(folder, "договор.txt"), "Договор")
        Using dialog As New MailIn.MailOtherDialog(_manProcId, agreement, MailOtherDS.document_enum.agreement, Guid.Empty, False)
            dialog.Show()
            Assert.Equal({"договор.txt"}, dialog.lstFiles.Items.Cast(Of Object)().Select(Function(f) f.ToString()))
            dialog.btnOk.PerformClick()
        End Using
        Assert.True(MailOtherBO.GetById(agreement).MailOther.Single().has_pinned_file)
    End Sub

End Class
