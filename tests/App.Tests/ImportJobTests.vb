' Runs the program's procedure registration, manager report, bank-statement and 1C transaction
' imports, and template document generation against the test database, then checks the rows they
' leave behind. xUnit builds a new instance for each test, so each test gets its own manager and
' procedure type from the constructor. NewProcedure ties a ManagerProcedure row to those two and a
' debtor, and Row reads back exactly one row. The import tests write their input files to the temp
' folder, run the program's own form or importer, and compare the AccountTransaction rows ordered
' by type. GenerateFromTemplate writes a Word HTML template with one merge field, registers it as
' a Document, and returns the archive row that generation produced.
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.Model.DataExchange
Imports GARTARO.Data.CS.ImportBankStatement.Forms
Imports GARTARO.Data.CS.ManagerProcedure.Report
Imports GARTARO.Data.CS.ProcedureRegister

' The registration of a procedure, the manager's report data, the bank statement import and a
' document generated from its template.
Public Class ImportJobTests
    Implements IClassFixture(Of DatabaseFixture)

    ''' <summary>
    ''' Fresh for each test instance, so one test's rows never share a manager or procedure type
    ''' with another's.
    ''' </summary>
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        ' ManagerReportXmlHoldsTheProcedure expects the manager's INN and the surname Сидоров in
        ' the report.
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn) VALUES (@p0, 'Сидоров', 'Олег', 'Ильич', TRUE, '772200112233')", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, 'Конкурсное производство')", Nothing, _procedureId)
    End Sub

    ''' <summary>
    ''' Single throws on zero or on several rows, so each query passed here must match exactly one
    ''' row.
    ''' </summary>
    Private Shared Function Row(ByVal sql As String, ByVal id As Guid) As DataRow
        Return DataAccess.Fill(New DataTable(), sql, Nothing, id).Rows.Cast(Of DataRow)().Single()
    End Function

    ''' <summary>
    ''' fields is either empty or starts with ", " and names extra columns, one for each value in
    ''' values; closed is always FALSE.
    ''' </summary>
    Private Function NewProcedure(ByVal deptorId As Guid, ByVal fields As String, ByVal ParamArray values() As Object) As Guid
        Dim manProcId = Guid.NewGuid()
        ' The four fixed parameters are @p0 to @p3, so the extra values are numbered from @p4.
        ' Three values give ", @p4, @p5, @p6". CObj makes the array Object() so the values can be
        ' concatenated onto it.
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed" & fields & ") VALUES (@p0, @p1, @p2, @p3, FALSE" &
                           String.Concat(values.Select(Function(v, i) ", @p" & (i + 4))) & ")", Nothing, {CObj(manProcId), _managerId, deptorId, _procedureId}.Concat(values).ToArray())
        Return manProcId
    End Function

    ' ProcedureRegistrar's path for a procedure picked from the list: the temporary procedure is
    ' put under the manager, its exchange settings kept, and then saved as the registered one
    ' with the debtor's data, the case and start date, linked to the user.
    <Fact>
    Public Sub TemporaryProcedureIsRegistered()
        Dim userId = Guid.NewGuid()
        ' The login carries the user's id, so repeated runs never collide on login.
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel) VALUES (@p0, @p1, 1)", Nothing, userId, "reg-" & userId.ToString("N"))
        Dim bo As New ProcedureRegisterBO(DBCommon.g_Connection, _managerId)
        ' OrderDate is a day-first string, and the assertion reads it back as 1 March 2024 in
        ' procedure_start; OrderNumber lands in verdict_id.
        Dim info As New CourtProcedureInfo With {.ManagerId = _managerId, .ProcedureType = _procedureId, .OrderNumber = "А40-123/2024", .OrderDate = "01.03.2024",
            .Debtor = New CourtDebtorInfo With {.ShortName = "ООО Ромашка", .Inn = "7701000001"}}
        ' CreateTempRecords makes the temporary debtor and procedure under the manager; the ids
        ' returned must be copied into info before the following calls, which work from info.
        Dim temp = bo.UpdateTempRecordsId(info, bo.CreateTempRecords(_managerId))
        info.Debtor.Id = temp.DebtorId
        info.ManProcId = temp.ManProcId
        bo.UpdateDebtorProcedure(info)
        bo.UpdateDataExchangeSettings(New DataExchangeSettingsExtended With {.DatamartAccept = True}, userId, temp)
        ' Runs last: it turns the temporary records into the registered procedure and links the
        ' user, which the UserProcedure count checks.
        bo.UpdateDebtorAndSaveProcedure(info, False, userId)

        Dim procedure = Row("SELECT * FROM ManagerProcedure WHERE manproc_id = @p0", info.ManProcId)
        Assert.Equal({CObj(_managerId), temp.DebtorId, _procedureId, "А40-123/2024", #3/1/2024#},
                     {procedure("manager_id"), procedure("deptor_id"), procedure("procedure_id"), procedure("verdict_id"), procedure("procedure_start")})
        Dim debtor = Row("SELECT * FROM Deptor WHERE deptor_id = @p0", temp.DebtorId)
        Assert.Equal({"ООО Ромашка", "7701000001"}, {debtor("name"), debtor("inn")})
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM UserProcedure WHERE user_id = @p0 AND manproc_id = @p1", Nothing, userId, info.ManProcId)))
        Assert.True(CBool(Row("SELECT is_use_data_mart FROM DataExchange WHERE manproc_id = @p0", info.ManProcId)(0)))
    End Sub

    ' The manager's report (AdditionalTabView): the data Prepare gathers, written as XML, holds
    ' the case, the debtor, the manager and the measures the procedure's form stored (JavaScriptSerializer's JSON).
    <Fact>
    Public Sub ManagerReportXmlHoldsTheProcedure()
        Dim deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, inn, sex) VALUES (@p0, 'ООО Вектор', '7702000002', 0)", Nothing, deptorId)
        ' The measure is stored as JavaScriptSerializer JSON. \/Date(...)\/ counts milliseconds
        ' since 1970 UTC, so 1688342400000 ms is 2023-07-03 00:00 UTC, the value expected in
        ' ДатаПринятойМеры.
        Dim manProcId = NewProcedure(deptorId, ", verdict_id, procedure_start, measure", "А41-77/2023", #6/15/2023#,
                                     "[{""ВидМеры"":""Инвентаризация"",""ДатаПринятойМеры"":""\/Date(1688342400000)\/""}]")
        Dim report = ManagerReportData.Prepare(manProcId, True)
        Dim text As New StringWriter()
        ' The serializer is built for the runtime type of whatever Prepare returned.
        Call New Xml.Serialization.XmlSerializer(report.GetType()).Serialize(text, report)
        Dim root = Xml.Linq.XDocument.Parse(text.ToString()).Root
        Assert.Equal({"А41-77/2023", "ООО Вектор", "7702000002", "772200112233", "Инвентаризация", "2023-07-03T00:00:00Z"},
                     {root.Element("Номер_дела").Value, root.Element("Должник").Value, root.Element("ИНН_должника").Value, root.Element("ИНН_управляющего").Value,
                      root.Descendants("ВидМеры").Single().Value, root.Descendants("ДатаПринятойМеры").Single().Value})
        Assert.Contains("Сидоров", root.Element("Арбитражный_управляющий").Value)
    End Sub

    ' The bank statement (MainMenuController's import): of a client-bank file, the document paid
    ' to the debtor's account becomes an income, the one it paid an outcome, each on the chosen
    ' account of the procedure; a document between others' accounts is left out.
    <Fact>
    Public Sub BankStatementBecomesIncomeAndOutcome()
        Dim deptorId = Guid.NewGuid(), deptorAccountId = Guid.NewGuid(), accountId = Guid.NewGuid()
        ' Twenty characters, unique to each run, so only this test's debtor account matches the
        ' statement.
        Dim own = "40702810" & Guid.NewGuid().ToString("N").Substring(0, 12)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Вектор', 0)", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account) VALUES (@p0, @p1, @p2)", Nothing, deptorAccountId, deptorId, own)
        Dim manProcId = NewProcedure(deptorId, "")
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name) VALUES (@p0, @p1, 'Основной счет')", Nothing, accountId, manProcId)
        Dim file = Path.GetTempFileName()
        ' Three documents in Windows-1251. No. 15 pays the debtor's account and is expected as an
        ' income dated by ДатаПоступило (06.03), not Дата (05.03). No. 16 pays out of it and is
        ' expected as -200.00 on its Дата. No. 17 moves money between two other accounts and must
        ' produce no row.
        IO.File.WriteAllLines(file, {"1CClientBankExchange", "ВерсияФормата=1.02",
            "СекцияДокумент=Платежное поручение", "Номер=15", "Дата=05.03.2024", "Сумма=1500.50", "ПлательщикСчет=40702810999999999999", "Плательщик1=ООО Покупатель",
            "ПолучательСчет=" & own, "НазначениеПлатежа=Оплата по договору", "ДатаПоступило=06.03.2024", "КонецДокумента",
            "СекцияДокумент=Платежное поручение", "Номер=16", "Дата=07.03.2024", "Сумма=200.00", "ПлательщикСчет=" & own,
            "ПолучательСчет=40702810888888888888", "Получатель1=ООО Поставщик", "НазначениеПлатежа=Оплата услуг", "КонецДокумента",
            "СекцияДокумент=Платежное поручение", "Номер=17", "Дата=07.03.2024", "Сумма=99.00", "ПлательщикСчет=40702810777777777777",
            "ПолучательСчет=40702810888888888888", "КонецДокумента", "КонецФайла"}, Text.Encoding.GetEncoding(1251))
        ' Show makes the buttons visible; PerformClick does nothing on a button that cannot be
        ' selected.
        Using form As New FormLoadingBankStatement(Guid.NewGuid(), manProcId, DBCommon.g_Connection, New CreditorClaims.BankStatementBridge())
            form.Show()
            form.LoadStatement(file)
            form.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "Загрузить").PerformClick()
        End Using
        IO.File.Delete(file)
        ' Ordering by transaction_type puts the income (1) before the outcome (2), the order of
        ' the expected strings; payer holds the other party's name from either side.
        Dim rows = DataAccess.Fill(New DataTable(), "SELECT * FROM AccountTransaction WHERE account_id = @p0 ORDER BY transaction_type", Nothing, accountId).Rows.Cast(Of DataRow)()
        Assert.Equal({"1 1500.50 06.03.2024 ООО Покупатель " & deptorAccountId.ToString(), "2 -200.00 07.03.2024 ООО Поставщик " & deptorAccountId.ToString()},
                     rows.Select(Function(r) String.Join(" ", r("transaction_type"), CDec(r("amount")).ToString(Globalization.CultureInfo.InvariantCulture),
                                                         CDate(r("transaction_date")).ToString("dd.MM.yyyy"), r("payer"), r("deptor_account_id"))))
    End Sub

    ' The 1C import (MainMenuController's): of the operations of the period in the 1C infobase, an
    ' entry debiting the chosen 1C account becomes an income, one crediting it an outcome, each on
    ' the procedure's account and the debtor's bank account; entries of other accounts are left out.
    <Fact>
    Public Sub AccountingEntriesOf1CBecomeIncomeAndOutcome()
        Dim deptorId = Guid.NewGuid(), deptorAccountId = Guid.NewGuid(), accountId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Луч', 0)", Nothing, deptorId)
        Dim manProcId = NewProcedure(deptorId, "")
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name) VALUES (@p0, @p1, 'Основной счет')", Nothing, accountId, manProcId)
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        Dim entries = infobase.Tables.Add("Проводки")
        ' The columns the importer reads from the Проводки table written as infobase.xml.
        entries.Columns.AddRange({New DataColumn("Операция"), New DataColumn("Дата"), New DataColumn("Содержание"), New DataColumn("Дебет"), New DataColumn("Кредит"), New DataColumn("Сумма")})
        ' Expected outcome per entry: this one debits 51 and becomes an income; the 76/68 entry of
        ' the same operation touches neither side of 51 and is skipped; the 60.1/51 entry credits
        ' 51 and becomes -200; the April entry falls outside the March period and is skipped.
        entries.Rows.Add("1", "2024-03-05", "Оплата от покупателя", "51", "62.1", "1500.5")
        entries.Rows.Add("1", "2024-03-05", "НДС с аванса", "76", "68", "250")
        entries.Rows.Add("2", "2024-03-20", "Оплата поставщику", "60.1", "51", "200")
        entries.Rows.Add("3", "2024-04-02", "Оплата за апрель", "51", "62.1", "999")
        infobase.WriteXml(Path.Combine(folder, "infobase.xml"))
        ' Process-wide, so the folder stays named for any later test in the same run.
        Environment.SetEnvironmentVariable("V1CENTERPRISE_INFOBASE", folder)
        ' The shared program state keeps this user after the test ends.
        CreditorClaims.GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = Guid.NewGuid()}

        Dim importer As New CreditorClaims.AccountTransactionImporter1C(manProcId, deptorId)
        importer.Import(Nothing, #3/1/2024#, #3/31/2024#, "51", accountId, deptorAccountId)

        ' payment_basing carries the entry's Содержание, checked in place of a payer.
        Dim rows = DataAccess.Fill(New DataTable(), "SELECT * FROM AccountTransaction WHERE account_id = @p0 ORDER BY transaction_type", Nothing, accountId).Rows.Cast(Of DataRow)()
        Assert.Equal({"1 1500.5 05.03.2024 Оплата от покупателя " & deptorAccountId.ToString(), "2 -200 20.03.2024 Оплата поставщику " & deptorAccountId.ToString()},
                     rows.Select(Function(r) String.Join(" ", r("transaction_type"), CDec(r("amount")).ToString(Globalization.CultureInfo.InvariantCulture),
                                                         CDate(r("transaction_date")).ToString("dd.MM.yyyy"), r("payment_basing"), r("deptor_account_id"))))
        ' The log's count, 2, matches the two rows kept out of four entries.
        Assert.StartsWith("Импортировано операций из 1С: 2 (должник ООО Луч)", IO.File.ReadAllText(importer.LogFileName))
    End Sub

    ' A template of the user's own whose text ends with the merge field ПАУ.field, generated for the
    ' procedure as the action's generation form does; the row the procedure's archive keeps.
    Friend Shared Function GenerateFromTemplate(ByVal text As String, ByVal field As String, ByVal manProcId As Guid, ByVal managerId As Guid, ByVal procedureId As Guid, ByVal deptorId As Guid) As DataRow
        Dim documentId = Guid.NewGuid(), actionId = Guid.NewGuid()
        ' The file name comes from the document id, so concurrent or repeated calls do not
        ' overwrite each other's template.
        Dim folder = Settings.Instance.UserTemplateExampleFolder, template = documentId.ToString("N") & ".doc"
        Directory.CreateDirectory(folder)
        ' Word HTML: the conditional comments mark a MERGEFIELD named ПАУ.field, and «field» is
        ' the placeholder text that generation replaces.
        IO.File.WriteAllText(Path.Combine(folder, template), "<html><body><p>" & text &
            "<!--[if supportFields]><span style='mso-element:field-begin'></span> MERGEFIELD ПАУ." & field & " \* MERGEFORMAT <span style='mso-element:field-separator'></span><![endif]-->" &
            "«" & field & "»<!--[if supportFields]><span style='mso-element:field-end'></span><![endif]--></p></body></html>")
        DataAccess.Execute("INSERT INTO Document (document_id, type, name, template, copy_file, add_reports, mail_type, custom, extend, onblank, excluded) " &
                           "VALUES (@p0, 0, 'Уведомление', @p1, FALSE, FALSE, 0, FALSE, 'word', FALSE, FALSE)", Nothing, documentId, template)
        ' Matches the ПАУ prefix written into the template's merge field.
        GALRIRIX.ReportLib.Config.TheInstance.AppPrefix = "ПАУ" ' as StartupModule.InitReportLib sets them
        GALRIRIX.ReportLib.Config.TheInstance.TmpDir = Settings.Instance.TempFolder
        GALRIRIX.GARTARO.Reports.Documents.TheInstance.Init()
        Dim generator As New GALRIRIX.GARTARO.Reports.DocumentGenerator(documentId, manProcId, managerId, procedureId, deptorId, actionId, Guid.Empty, False, False)
        ' Parameters must be prepared before generator.Params is merged into the cache whose Props
        ' GenerateDocument receives.
        generator.PrepareParameters(documentId)
        Dim cache As New InternalDS()
        cache.Merge(generator.Params)
        Dim archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(actionId, documentId, generator, Date.Today, cache.Props, False, Guid.Empty, "", False, "")
        ' Only the template file is removed; the generated document stays in the archive row read
        ' below.
        IO.File.Delete(Path.Combine(folder, template))
        Return Row("SELECT * FROM DocumentArchive WHERE row_id = @p0", archiveId)
    End Function

    ' A document of an action (DocumentGenerationForm): the generator of the template gathers its
    ' parameters, GenerationBO fills the template's merge field with the debtor's name and keeps
    ' the document in the procedure's archive.
    <Fact>
    Public Sub DocumentIsGeneratedFromItsTemplate()
        Dim deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Заря', 0)", Nothing, deptorId)
        Dim manProcId = NewProcedure(deptorId, "")
        ' Maps the parameter to Deptor.name; the NOT EXISTS guard makes the insert a no-op when
        ' the row is already there, so reruns do not fail on the key.
        DataAccess.Execute("INSERT INTO Params (param_id, name, datasource, dataname, type, visible) SELECT @p0, 'Наименование должника', 'Deptor', 'name', 1, TRUE " &
                           "WHERE NOT EXISTS (SELECT 1 FROM Params WHERE param_id = @p0)", Nothing, Util.ConvertLongToGuid(28))
        ' The field becomes ПАУ.ПРЕДПРИЯТИЕ.Наименование, so the filled text should read "Должник:
        ' ООО Заря".
        Dim archived = GenerateFromTemplate("Должник: ", "ПРЕДПРИЯТИЕ.Наименование", manProcId, _managerId, _procedureId, deptorId)
        Assert.Equal(manProcId, archived("manproc_id"))
        ' The archive keeps the document zipped; it is unpacked and read as UTF-8.
        Dim content = Text.Encoding.UTF8.GetString(ZippedData.Extract(CType(archived("document"), Byte())))
        ' HtmlDecode lets the check pass whether the name is written as characters or as HTML
        ' entities.
        Assert.Contains("Должник: ООО Заря", Net.WebUtility.HtmlDecode(content))
    End Sub

End Class
