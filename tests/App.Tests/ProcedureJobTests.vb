Imports System.Threading
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.CreditorMeetings
Imports GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
Imports GALRIRIX.GARTARO.Model.Assembly
Imports GARTARO.Data.CS.Debtor.Model
Imports GARTARO.Data.CS.ImportBankAccount
Imports GARTARO.Data.CS.ImportBankAccount.Validation
Imports GARTARO.Domain.Debtor.BankAccount
Imports GARTARO.PersonalProperty.Core
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

' The jobs of a procedure's sections: meetings, the task list, the estate, the debtor's accounts,
' the mail's envelopes and postal registry, the template list.
Public Class ProcedureJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, @p1, 0)", Nothing, _deptorId, "ООО Должник " & _deptorId.ToString("N"))
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, deptor_id, closed) VALUES (@p0, @p1, FALSE)", Nothing, _manProcId, _deptorId)
    End Sub

    Private Function NewAssembly(ByVal assemblyDate As Date) As Guid
        Dim id = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Assembly (assembly_id, manproc_id, assembly_date) VALUES (@p0, @p1, @p2)", Nothing, id, _manProcId, assemblyDate)
        Return id
    End Function

    Private Shared Sub RunInSta(ByVal work As System.Action)
        Dim failure As Exception = Nothing
        Dim thread As New Thread(Sub()
                                     Try
                                         work()
                                     Catch ex As Exception
                                         failure = ex
                                     End Try
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        thread.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Runs the work while a timer closes the windows it opens (a message, a preview), each seen first;
    ' none while running says a process still runs (its progress window closes itself at the end).
    Friend Shared Sub ClosingWindows(ByVal work As System.Action, Optional ByVal seen As Action(Of Form) = Nothing, Optional ByVal running As Func(Of Boolean) = Nothing)
        Using closer As New System.Windows.Forms.Timer With {.Interval = 300}
            AddHandler closer.Tick, Sub() If running Is Nothing OrElse Not running() Then Application.OpenForms.Cast(Of Form)().ToList().ForEach(Sub(f)
                                                                                            If seen IsNot Nothing Then seen(f)
                                                                                            f.Close()
                                                                                        End Sub)
            closer.Start()
            work()
        End Using
    End Sub

    ' A meeting saved as the meetings page sends it: the program's model reads what it needs and
    ' writes the page's other fields back, so the stored meeting keeps its dates, state and address.
    <Fact>
    Public Sub MeetingKeepsThePagesJson()
        Dim id = Guid.NewGuid()
        Dim page = "{""idСобрания"":""" & id.ToString() & """,""видСобрания"":""заочное"",""датаСобрания"":""2025-03-10T10:00:00""," &
                   """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                   """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                   """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":true},""адресСобрания"":{""полныйАдрес"":""г. Тверь, ул. Мира, 1""}}"
        Dim meeting = JsonConvert.DeserializeObject(Of Meeting)(page)
        Dim adapter As New AssemblyAdapter With {.ManProcId = _manProcId, .Type = AssemblyType.CreditorAssembly, .IsAbsentee = meeting.MeetingKind = "заочное"}
        adapter.Json = JsonConvert.SerializeObject(meeting, JsonDBFactory.JsonDateSettings)
        adapter.CreateToDB()

        Dim stored As New AssemblyAdapter(id)
        Assert.Equal(New Date(2025, 3, 10, 10, 0, 0), stored.AssemblyDate)
        Assert.True(stored.IsAbsentee)
        Assert.True(stored.Incomplete)
        Assert.Equal("г. Тверь, ул. Мира, 1", JObject.Parse(stored.Json)("адресСобрания")("полныйАдрес").ToString())
        Assert.Equal(id, JsonConvert.DeserializeObject(Of Meeting)(stored.Json).Id)
    End Sub

    ' The task list: an open procedure owes the message of its introduction, of a coming meeting
    ' and of a past meeting's results; a task resolved leaves the list, and the list adds no task twice.
    <Fact>
    Public Sub ManagerTasksFollowTheProcedure()
        NewAssembly(Date.Now.AddDays(10))
        NewAssembly(Date.Now.AddDays(-10))
        Dim controller As New ManagerTaskController()
        Dim mine = Function() JArray.Parse(controller.GetManagerTasks()).Where(Function(t) t("ПроцедураID").ToString() = _manProcId.ToString()).ToList()
        Dim tasks = mine()
        Assert.Equal({"О_введении_процедуры", "О_собрании_кредиторов", "О_результатах_собрания_кредиторов"}.OrderBy(Function(s) s),
                     tasks.Select(Function(t) t("Тип")("Второстепенный").ToString()).OrderBy(Function(s) s))
        Dim introduction = New Guid(tasks.First(Function(t) t("КраткаяФормулировка").ToString().Contains("введении"))("ЗадачаID").ToString())

        DataAccess.Execute("UPDATE ManagerProcedure SET fedresurs_number = '12345', fedresurs_date = @p1 WHERE manproc_id = @p0", Nothing, _manProcId, New Date(2025, 2, 3))
        Dim deptor = DeptorBO.GetById(_deptorId).Deptor(0)
        Assert.Contains("""Номер"":""12345""", controller.CheckEfirMessage(introduction, _manProcId, deptor))
        controller.ResolveAs(introduction, "[""12345""]", Guid.NewGuid())
        Assert.Equal(2, mine().Count)
    End Sub

    ' A past meeting's results task finds the message of the results, not the meeting's announcement.
    <Fact>
    Public Sub ResultsTaskLooksForTheResultsMessage()
        Dim past = NewAssembly(Date.Now.AddDays(-10))
        DataAccess.Execute("UPDATE Assembly SET msgInFedresursNumber = '111', json = '{}' WHERE assembly_id = @p0", Nothing, past)
        Dim controller As New ManagerTaskController()
        Dim task = New Guid(JArray.Parse(controller.GetManagerTasks()).Single(Function(t) t("ПроцедураID").ToString() = _manProcId.ToString() AndAlso
                                                                                   t("Тип")("Второстепенный").ToString() = "О_результатах_собрания_кредиторов")("ЗадачаID").ToString())
        Dim deptor = DeptorBO.GetById(_deptorId).Deptor(0)
        Assert.Equal(String.Empty, controller.CheckEfirMessage(task, _manProcId, deptor))
        DataAccess.Execute("UPDATE Assembly SET json = @p1 WHERE assembly_id = @p0", Nothing, past, "{""номерСообщенияОРезультатахЕФРСБ"":""222"",""датаПубликацииРезультатовЕФРСБ"":""2025-03-20""}")
        Assert.Contains("""Номер"":""222"",""Дата"":""20.03.2025""", controller.CheckEfirMessage(task, _manProcId, deptor))
    End Sub

    ' An estate object of a citizen's property is a personal item numbered after the procedure's
    ' items, its text the object's report line and the object kept as JSON.
    <Fact>
    Public Sub PersonalPropertyBecomesAnItem()
        Dim controller As New PersonalPropertyController(DBCommon.g_Connection)
        controller.CreateImmovableObject(_manProcId, New ImmovableItem With {.ReportString = "Гараж", .CadastralNumber = "69:40:0100"})
        Dim flatId = controller.CreateImmovableObject(_manProcId, New ImmovableItem With {.ReportString = "Квартира, 45 кв. м", .CadastralNumber = "69:40:0200"})
        Dim flat = ItemListBO.GetList(_manProcId).ItemList.Single(Function(i) i.item_id = flatId)
        Assert.Equal(2, CInt(flat.item_number))
        Assert.True(flat.is_personal)
        Assert.Equal("Квартира, 45 кв. м", flat.name)
        Assert.Equal("69:40:0200", JsonConvert.DeserializeObject(Of ImmovableItem)(flat.json).CadastralNumber)
    End Sub

    ' The accounts copied from a spreadsheet: a heading is skipped, the bank found by its BIK, an
    ' account the debtor has or with a short number is kept out, an unknown state is taken as open;
    ' the rest become the debtor's accounts.
    <Fact>
    Public Sub BankAccountsAreImportedFromTheClipboard()
        Dim bik = Guid.NewGuid().ToString("N").Substring(0, 9)
        Dim banks As New ContactDS()
        Dim bank = ContactBO.NewContactRow(banks)
        banks.Contact.AddContactRow(bank)
        bank.lastname = "ПАО Банк"
        bank("bank_bik") = bik
        Dim bankId = ContactBO.Create(banks)
        Dim accounts As New DeptorAccountDS()
        DebtorAccountHelper.FillByDebtorAccounts(accounts, {New DebtorBankAccount With {.AccountNumber = "40817810000000000001", .BankContactId = bankId.ToString()}}, _deptorId)
        Dim text = String.Join(vbCrLf, {"Номер счёта" & vbTab & "Банк" & vbTab & "БИК",
                                        "40817 810 000000000002" & vbTab & "" & vbTab & bik & vbTab & "действует" & vbTab & "" & vbTab & "01.02.2020",
                                        "40817810000000000003" & vbTab & "" & vbTab & bik & vbTab & "Закрыт" & vbTab & "05.06.2023",
                                        "40817810000000000001" & vbTab & "" & vbTab & bik,
                                        "4081781" & vbTab & "" & vbTab & bik})
        Dim imported As DebtorBankAccount() = Nothing
        RunInSta(Sub()
                     Clipboard.SetText(text)
                     imported = New ImportAccountsFromBufferExcel().ImportFromBuffer().ToArray()
                 End Sub)
        Assert.Equal(4, imported.Length)
        Call New BankRecognition(String.Empty).RecognizeAndFillBanks(imported)
        Dim sorted As New DebtorAccountSortedByValidationCollection(accounts, imported)
        Assert.True(sorted.HasInvalidData)
        Assert.Equal("4081781", sorted(ValidationStatus.Invalid).Single().AccountNumber)
        Assert.Equal("40817810000000000001", sorted(ValidationStatus.Duplicate).Single().AccountNumber)
        DebtorAccountValidationHelper.PrepareUnknownStatuses(sorted)
        DebtorAccountHelper.FillByDebtorAccounts(accounts, sorted(ValidationStatus.Correct), _deptorId)
        DeptorAccountBO.UpdateAll(accounts)

        Dim stored = DeptorAccountBO.GetByDeptorId(_deptorId).DeptorAccount.ToDictionary(Function(a) a.account)
        Assert.Equal(3, stored.Count)
        Assert.False(stored("40817810000000000002").is_close)
        Assert.Equal(New Date(2020, 2, 1), stored("40817810000000000002").open_date)
        Assert.True(stored("40817810000000000003").is_close)
        Assert.Equal(New Date(2023, 6, 5), stored("40817810000000000003").close_date)
        Assert.Equal("ПАО Банк", DebtorAccountHelper.GetDebtorBankAccount(stored("40817810000000000003")).BankName)
    End Sub

    ' A letter's envelope: the addressee's index is taken out of the address, the sender is the
    ' manager with the legal address (no correspondence address given) and its index; the envelope
    ' goes to the print preview.
    <Fact>
    Public Sub EnvelopeOfALetter()
        Dim managerId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, a_index, a_region, a_city, a_address) " &
                           "VALUES (@p0, 'Петров', 'Иван', 'Сергеевич', TRUE, '170100', 'Тверская обл.', 'г. Тверь', 'ул. Советская, 5')", Nothing, managerId)
        Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.Manager
        Dim envelope = EnvelopeBuilder.CreateTextEnvelope(managerId, Guid.NewGuid(), "ООО Должник", "ООО Кредитор", "123456, г. Москва, ул. Мира, 1", AddressKind.DefaultAddress, _deptorId)
        Assert.Equal("ООО Кредитор", envelope.ToName)
        Assert.Equal("123456", envelope.ToIndex)
        Assert.Equal("г. Москва, ул. Мира, 1", envelope.ToAddr)
        Assert.Equal("170100", envelope.FromIndex)
        Assert.Contains("г. Тверь", envelope.FromAddr)
        Assert.StartsWith("Петров", envelope.FromName)
        Dim previewed As GALRIRIX.PrintEnvelope.Data() = Nothing
        ClosingWindows(Sub() GALRIRIX.PrintEnvelopeAPI.PrintEnvelope.ShowPrintPreview(Nothing, {envelope}),
                       Sub(f) If TypeOf f Is GALRIRIX.PrintEnvelope.FormPrintPreview Then previewed = CType(f.GetType().GetField("m_DataArr", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f), GALRIRIX.PrintEnvelope.Data()))
        Assert.Same(envelope, previewed.Single())
    End Sub

    ' A letter's envelope signed with the procedure's manager title and the manager: for a
    ' procedure type with no manager title the sender is the debtor and the manager's full name,
    ' with no blank title in front.
    <Fact>
    Public Sub EnvelopeOfAProcedureWithoutAManagerTitle()
        Dim managerId = Guid.NewGuid(), procedureId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, a_index, a_region, a_city, a_address) " &
                           "VALUES (@p0, 'Петров', 'Иван', 'Сергеевич', TRUE, '170100', 'Тверская обл.', 'г. Тверь', 'ул. Советская, 5')", Nothing, managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, procedureId, "Процедура " & procedureId.ToString("N"))
        Dim envelopeFrom = Settings.Instance.EnvelopeFrom
        Settings.Instance.EnvelopeFrom = Settings.EnvelopeFromEnum.ProcedureInstrFull_ManagerFIO
        Try
            Dim envelope = EnvelopeBuilder.CreateTextEnvelope(managerId, procedureId, "ООО Должник", "ООО Кредитор", "123456, г. Москва, ул. Мира, 1", AddressKind.DefaultAddress, _deptorId)
            Assert.Equal("ООО Должник Петров Иван Сергеевич", envelope.FromName)
        Finally
            Settings.Instance.EnvelopeFrom = envelopeFrom
        End Try
    End Sub

    ' The template list's filters: a procedure type keeps its own templates, the user's filter the
    ' user's templates (the excluded ones only when asked), the unlinked filter those of no action;
    ' the list's menu offers each procedure type.
    <Fact>
    Public Sub TemplateFiltersKeepTheirTemplates()
        Dim procedureId = Guid.NewGuid(), actionId = Guid.NewGuid(), groupId = Guid.NewGuid()
        Dim system = Guid.NewGuid(), user = Guid.NewGuid(), excluded = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, procedureId, "Процедура " & procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority) VALUES (@p0, @p1, 'Мероприятие', 1)", Nothing, actionId, procedureId)
        For Each doc In {({system, False, False}), ({user, True, False}), ({excluded, True, True})}
            DataAccess.Execute("INSERT INTO Document (document_id, name, template, extend, onblank, custom, excluded) VALUES (@p0, 'Шаблон', 'tpl.doc', 'word', FALSE, @p1, @p2)", Nothing, doc(0), doc(1), doc(2))
            DocumentGroupValuesBO.Insert(CType(doc(0), Guid), groupId)
        Next
        DataAccess.Execute("INSERT INTO ActionDocument (procedure_id, action_id, document_id, custom) VALUES (@p0, @p1, @p2, FALSE)", Nothing, procedureId, actionId, system)
        Dim kept = Function(filter As String, showExcluded As Boolean) ProcedureFilters.GetTemplatesForFilter(filter, showExcluded).DocumentGroupValues.
                       Select(Function(r) r.document_id).Where(Function(id) {system, user, excluded}.Contains(id)).ToArray()

        Assert.Equal({system}, kept(ProcedureFilters.ProcedurePrefix & procedureId.ToString(), False))
        Assert.Equal({user}, kept("UserDocumentFilter", False))
        Assert.Equal({excluded, user}.OrderBy(Function(g) g), kept("UserDocumentFilter", True).OrderBy(Function(g) g))
        Assert.Equal({user}, kept("UnlinkedDocumentFilter", False))
        Assert.Equal("Процедура " & procedureId.ToString("N"), ProcedureFilters.GetFilterDisplayName(ProcedureFilters.ProcedurePrefix & procedureId.ToString()))
        Assert.Contains(New ProcedureFilters.FilterActions()._rootAction.PrSubAction, Function(a) a.Command = ProcedureFilters.ProcedurePrefix & procedureId.ToString())
    End Sub

    ' An order of the mail's orders section, entered in its dialog: numbered after the procedure's
    ' orders (the other documents counting apart), saved on OK and shown again when reopened.
    <Fact>
    Public Sub OrderIsEnteredInItsDialog()
        Dim enter = Function(kind As MailOtherDS.document_enum, name As String)
                        Using dialog As New MailIn.MailOtherDialog(_manProcId, Guid.Empty, kind, Guid.Empty, False)
                            dialog.Show()
                            dialog.txtDocumentName.Text = name
                            dialog.btnOk.PerformClick()
                            Return dialog.txtMailNumber.Text
                        End Using
                    End Function
        Assert.Equal("1", enter(MailOtherDS.document_enum.order, "Приказ об инвентаризации"))
        Assert.Equal("2", enter(MailOtherDS.document_enum.order, "Приказ о торгах"))
        Assert.Equal("1", enter(MailOtherDS.document_enum.other, "Акт"))
        Dim second = MailOtherBO.GetByFilter(_manProcId, MailOtherDS.document_enum.order, "", New Object() {}).MailOther.Single(Function(m) m.mail_number = "2")
        Assert.Equal(Date.Today, second.send_date)
        Using dialog As New MailIn.MailOtherDialog(_manProcId, second.mail_id, MailOtherDS.document_enum.order, Guid.Empty, False)
            dialog.Show()
            Assert.Equal("Приказ о торгах", dialog.txtDocumentName.Text)
            Assert.Equal("Приказ", dialog.Text)
        End Using
    End Sub

    ' The outgoing letters sort by their numbers read through the procedure's mask (the year in the
    ' number before the number); without a mask by all the number's digits.
    <Fact>
    Public Sub OutgoingLettersSortByTheProceduresMask()
        Dim letters As New DataTable("MailOut")
        letters.Columns.Add("mail_number", GetType(String))
        letters.Columns.Add("_mail_no", GetType(Long))
        letters.Columns.Add("send_date", GetType(Date))
        letters.Columns.Add("receipt_date", GetType(Date))
        For Each number In {"2/25", "10/24", "15/25"}
            letters.Rows.Add(number)
        Next
        Dim sorted = Function()
                         Call New CardIndex.MailNumberProcessor().FillMailNumbers(letters, _manProcId)
                         Return letters.Rows.Cast(Of DataRow)().OrderBy(Function(r) CLng(r("_mail_no"))).Select(Function(r) r("mail_number").ToString()).ToArray()
                     End Function
        DataAccess.Execute("UPDATE ManagerProcedure SET mask_mail_out = '%ny%/%y%' WHERE manproc_id = @p0", Nothing, _manProcId)
        Assert.Equal({"10/24", "2/25", "15/25"}, sorted())
        DataAccess.Execute("UPDATE ManagerProcedure SET mask_mail_out = NULL WHERE manproc_id = @p0", Nothing, _manProcId)
        Assert.Equal({"2/25", "10/24", "15/25"}, sorted())
    End Sub

    ' The post's registry file: a header and a line a letter, each field quoted, a quote doubled,
    ' named after the registry and the case with the characters a file name can't hold replaced.
    <Fact>
    Public Sub PostalRegistryFileIsWritten()
        Dim folder = Path.Combine(Path.GetTempPath(), "gartaro-pr-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ClosingWindows(Sub() App.Mail.GenerationPrFile.GenerationFile(Nothing, New List(Of String()) From {({"ADDRESS", "FIO"}), ({"г. Тверь; ул. Мира, 1", "ООО ""Кредитор"""})}, "7/2025", "А40-1/2025", folder))
        Dim lines = File.ReadAllLines(Path.Combine(folder, "Реестр 7_2025 А40-1_2025.csv"))
        Assert.Equal({"""ADDRESS"";""FIO""", """г. Тверь; ул. Мира, 1"";""ООО """"Кредитор""""""" }, lines)
        Directory.Delete(folder, True)
    End Sub

    ' The court documents' page (CourtDocumentsForm) makes a document of the file chosen in its file
    ' dialog, copied into the procedure's "Определения суда" folder; a document made of that stored
    ' copy, chosen there later, is made too, on the same file.
    <Fact>
    Public Sub CourtDocumentIsMadeOfAFileOfItsFolder()
        Dim manProcId = Guid.NewGuid(), managerId = Guid.NewGuid(), procedureId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Судов', 'Иван', 'Ильич', TRUE)", Nothing, managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, 'Конкурсное производство')", Nothing, procedureId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed) VALUES (@p0, @p1, @p2, @p3, FALSE)", Nothing, manProcId, managerId, _deptorId, procedureId)
        Dim chosen = Path.Combine(Path.GetTempPath(), "Определение " & manProcId.ToString("N") & ".pdf")
        File.WriteAllText(chosen, "%PDF-1.4")
        Dim stored = Path.Combine(FileStorageBO.GetProcedureFolderPath(managerId, _deptorId, procedureId), "Определения суда", Path.GetFileName(chosen))
        Using page As New CourtDocumentsForm(manProcId, Guid.Empty)
            For Each file In {chosen, stored}
                Dim made = JObject.Parse(page.CreateCourtDoc(JsonConvert.SerializeObject(New With {.ManProcId = manProcId, .FilePath = file, .Name = "Определение о введении процедуры"}), True))
                Assert.True(CBool(made("result")), CStr(made("error")))
            Next
        End Using
        Assert.Equal("%PDF-1.4", File.ReadAllText(stored))
        Assert.Equal(2, CourtDocumentsBO.GetCourtDocList(manProcId, False).Count)
        File.Delete(chosen)
    End Sub

    ' The procedure card's «Пакет запросов» (a RedFormButton, made as ManagerProcedureForm's designer
    ' makes it; the card itself holds WPF, which Mono lacks) repainted in part only, as when a window
    ' moved off uncovers its lower right quarter: that quarter is drawn as the whole button's paint
    ' has it.
    <Fact>
    Public Sub PackageRequestsButtonRepaintsAQuarterAsTheWholeButtonHasIt()
        Using button As New RedFormButton() With {.Font = New Drawing.Font("Segoe UI", 10.5!, Drawing.FontStyle.Regular, Drawing.GraphicsUnit.Point, CType(204, Byte)),
                                                 .ForeColor = Drawing.SystemColors.ControlLightLight, .Size = New Drawing.Size(110, 26), .Text = " Пакет запросов"}
            Dim paint = Function(clip As Drawing.Rectangle)
                            Dim image As New Drawing.Bitmap(button.Width, button.Height)
                            Using g = Drawing.Graphics.FromImage(image)
                                g.SetClip(clip)
                                GetType(RedFormButton).GetMethod("OnPaint", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {New PaintEventArgs(g, clip)})
                            End Using
                            Return image
                        End Function
            Dim quarter As New Drawing.Rectangle(button.Width \ 2, button.Height \ 2, button.Width - button.Width \ 2, button.Height - button.Height \ 2)
            Dim whole = paint(button.ClientRectangle), part = paint(quarter)
            Dim differing = (From x In Enumerable.Range(quarter.Left, quarter.Width) From y In Enumerable.Range(quarter.Top, quarter.Height)
                             Where whole.GetPixel(x, y) <> part.GetPixel(x, y)).Count()
            Assert.Equal(0, differing)
        End Using
    End Sub

End Class
