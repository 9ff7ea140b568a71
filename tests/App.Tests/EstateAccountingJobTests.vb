Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The estate's, the accounting's and the financial analysis' jobs, through the sections' own
' forms and the states of their views (the main window, the sections' controllers and grids hold
' WPF, which Mono lacks).
Public Class EstateAccountingJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _view As New GALRIRIX.Common.UI.Base.BaseView()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        ChosenProcedure(_view, _manProcId, _deptorId)
    End Sub

    ' A company's procedure chosen in the program's view (the state the sections read), its state.
    Friend Shared Function ChosenProcedure(ByVal view As GALRIRIX.Common.UI.Base.BaseView, ByVal manProcId As Guid, ByVal deptorId As Guid) As GartaroState
        Dim managerId = Guid.NewGuid(), procedureId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, procedureId, "Процедура " & procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Петров', 'Иван', 'Ильич', TRUE)", Nothing, managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Механика', 0)", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, procedure_start, closed) VALUES (@p0, @p1, @p2, @p3, @p4, FALSE)", Nothing, manProcId, managerId, deptorId, procedureId, #1/1/2024#)
        Dim state As New GartaroState(view)
        view.State = state
        GartaroState.Manager_ID = managerId
        state.ProcedureID = procedureId
        state.DebtorID = deptorId
        Dim program As New ProgramView(view)
        Return state
    End Function

    ' The program's controller as the sections' states reach it (GARTAROBaseController.Instance).
    Friend Class ProgramView
        Inherits GALRIRIX.GARTARO.UIBase.GARTAROBaseController

        Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
            MyBase.New(view)
            m_Inst = Me
        End Sub
    End Class

    ' An item entered in its card (the estate's "Добавить объект") is stored with its fields, and
    ' the rows of the estate's list (PledgedItemsView's state) give it with its group.
    <Fact>
    Public Sub ItemEnteredIsListedWithItsGroup()
        Dim groupId = Guid.NewGuid(), groupName = "Станки " & groupId.ToString("N").Substring(0, 6)
        DataAccess.Execute("INSERT INTO ItemGroup (group_id, name, group_type, manproc_id, kind, iscustom) VALUES (@p0, @p1, 3, @p2, 0, FALSE)", Nothing, groupId, groupName, _manProcId)
        Using card As New ItemEditForm(Guid.Empty, Guid.Empty, _manProcId)
            ProcedureJobTests.ClosingWindows(Sub() card.Show())
            Dim groups = LookupImportJobTests.Find(Of ComboBox)(card, "comboGroups")
            groups.SelectedIndex = groups.Items.IndexOf(groupName)
            LookupImportJobTests.Find(Of TextBox)(card, "txtName").Text = "Токарный станок"
            LookupImportJobTests.Find(Of TextBox)(card, "txtMadeYear").Text = "2019"
            LookupImportJobTests.Find(Of TextBox)(card, "txtQuantity").Text = "2"
            LookupImportJobTests.Find(Of TextBox)(card, "txtPriceBalance").Text = "1500"
            Dim ok = LookupImportJobTests.Find(Of Button)(card, "btnOk")
            Assert.True(ok.Enabled)
            ok.PerformClick()
            Assert.Equal(DialogResult.OK, card.DialogResult)
        End Using
        Dim item = ItemListBO.GetList(_manProcId).ItemList.Single()
        Assert.Equal({CObj("Токарный станок"), groupId, CShort(1), CShort(2019), 2.0, 1500.0}, {item.name, item.group_id, item.item_number, item.made_year, item.quantity, item.price_balance})
        Dim rows = New ItemListState(New GALRIRIX.Common.UI.Base.BaseView()).DataSource.Rows.Cast(Of DataRow)()
        Assert.Equal({"Токарный станок " & groupName}, rows.Select(Function(r) r("name") & " " & r("g_name")))
    End Sub


    ' «Анализ 2021–2023» entered in its dialog (FinanalizDialog): a figures' date each year.
    Friend Shared Sub EnterAnalysis(ByVal manProcId As Guid)
        Using dialog As New MailIn.FinanalizDialog(Guid.Empty, manProcId, Guid.Empty)
            dialog.Show()
            LookupImportJobTests.Find(Of TextBox)(dialog, "txtName").Text = "Анализ 2021–2023"
            LookupImportJobTests.Find(Of TextBox)(dialog, "txtRate").Text = "7.5"
            LookupImportJobTests.Find(Of DateTimePicker)(dialog, "dtpStart").Value = New Date(2021, 1, 1)
            LookupImportJobTests.Find(Of DateTimePicker)(dialog, "dtpFinish").Value = New Date(2023, 1, 1)
            LookupImportJobTests.Find(Of NumericUpDown)(dialog, "numStep").Value = 12
            LookupImportJobTests.Find(Of Button)(dialog, "btnOk").PerformClick()
        End Using
    End Sub

    ' A company's analysis made in the section's new-analysis dialog (FinanalizDialog) has a row of
    ' figures a date of its period; with its total assets the section's report (FAGeneratorNG over
    ' the seed's document FINANALIZ_CODE_2 and its template) shows their table and chart.
    <Fact>
    Public Sub CompanyAnalysisIsGeneratedWithItsChart()
        EnterAnalysis(_manProcId)
        Dim analysis = FinanalizBO.GetList(_manProcId).Finanaliz.Single()
        Dim figures = FinanalizDataBO.GetList(analysis.finanaliz_id).FinanalizData
        Assert.Equal({New Date(2021, 1, 1), New Date(2022, 1, 1), New Date(2023, 1, 1)}, figures.Select(Function(f) f.date_pick))
        For Each pair In figures.Zip({1000.0, 1750.0, 1250.0}, Function(f, v) Tuple.Create(f.data_id, v))
            DataAccess.Execute("UPDATE Finanaliz_data SET b300 = @p1 WHERE data_id = @p0", Nothing, pair.Item1, pair.Item2)
        Next

        Dim archiveId = FinancialAnalysisHost.GenerateCompanyAnalysis(_manProcId, analysis.finanaliz_id, Guid.Empty)
        Dim archived = DocumentArchiveBO.GetByID(archiveId).DocumentArchive.Single()
        Dim html = Text.Encoding.UTF8.GetString(GALRIRIX.GARTARO.Common.ZippedData.Extract(archived.document))
        Assert.Contains("Совокупные активы", html)
        Assert.Contains(">1750</td>", html.Replace(" ", ""))
        Dim chart = Text.RegularExpressions.Regex.Match(html, "<img src=""([^""]+\.png)""").Groups(1).Value
        Assert.True(IO.File.Exists(chart.Replace("\"c, IO.Path.DirectorySeparatorChar)), chart)
    End Sub


    ' A bank statement imported (MainMenuController's import, FormLoadingBankStatement) stores the
    ' document paid to the debtor as an income (code 1) and the one it paid as an outcome (code 2,
    ' negative), and the accounting's "Итоги" (AccountSummaryView) list both with their kind.
    <Fact>
    Public Sub ImportedIncomeAndOutcomeShowInTheTotals()
        Dim deptorAccountId = Guid.NewGuid(), accountId = Guid.NewGuid()
        Dim own = "40702810" & Guid.NewGuid().ToString("N").Substring(0, 12)
        DataAccess.Execute("INSERT INTO DeptorAccount (deptor_account_id, deptor_id, account) VALUES (@p0, @p1, @p2)", Nothing, deptorAccountId, _deptorId, own)
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Основной', 1)", Nothing, accountId, _manProcId)
        ImportStatement(_manProcId, own)

        GartaroState.CurrentUser = New Global.GARTARO.Domain.User With {.Id = Guid.NewGuid()}
        Dim totals = New AccountSummaryView(New GALRIRIX.Common.UI.Base.BaseView()).DataSource.Rows.Cast(Of DataRow)()
        Assert.Equal({"1 Доход 900.00", "2 Расход -300.00"},
                     totals.Select(Function(r) String.Join(" ", r("transaction_type"), r("op"), CDec(r("amount")).ToString(Globalization.CultureInfo.InvariantCulture))))
    End Sub

    ' An account stored with no group is listed in the accounts' list (AccountGroupListForm), the
    ' form staying open.
    <Fact>
    Public Sub AccountWithNoGroupIsListed()
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, is_main) VALUES (@p0, @p1, 'Без группы', FALSE)", Nothing, Guid.NewGuid(), _manProcId)
        Using form As New AccountGroupListForm(_manProcId)
            ProcedureJobTests.ClosingWindows(Sub() form.Show())
            Assert.True(form.Visible)
            Assert.Equal({"Без группы"}, LookupImportJobTests.Find(Of ListView)(form, "ctlList").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        End Using
    End Sub

    ' An outcome stored with no bank account of the debtor opened again in its form
    ' (OutcomeTransactionForm's model, which the page reads): its account is named and no bank
    ' account is given.
    <Fact>
    Public Sub OutcomeWithNoBankAccountOpensInItsForm()
        Dim accountId = Guid.NewGuid(), transactionId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Основной', 1)", Nothing, accountId, _manProcId)
        DataAccess.Execute("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, date_created, amount) VALUES (@p0, @p1, 2, @p2, @p2, -300)", Nothing, transactionId, accountId, #3/7/2024#)
        Using form As New OutcomeTransactionForm(_manProcId, transactionId, Nothing)
            Dim payment = Newtonsoft.Json.Linq.JObject.Parse(form.GetOutcomeModel())("payment")
            Assert.Equal("Основной", payment("Item2")("Item1").ToString())
            Assert.Equal(Newtonsoft.Json.Linq.JTokenType.Null, payment("Item3")("Item3").Type)
        End Using
    End Sub

    ' A new outcome saved in its form (OutcomeTransactionForm's CreateOutcome, with the model its page
    ' hands over) with no bank account, paid to a contact and put into the 1st queue: the current
    ' claim is made for the outcome, with its sum.
    <Fact>
    Public Sub OutcomeWithNoBankAccountMakesItsCurrentClaim()
        Dim accountId = Guid.NewGuid(), recipient = "ООО Охрана " & accountId.ToString("N").Substring(0, 8)
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Основной', 1)", Nothing, accountId, _manProcId)
        LookupImportJobTests.NewContact(recipient, DBCommon.ContactType.Organization)
        GartaroState.CurrentUser = New Global.GARTARO.Domain.User With {.Id = Guid.NewGuid()}
        Using form As New OutcomeTransactionForm(_manProcId, Guid.Empty, Nothing)
            Assert.True(form.CreateOutcome("{""outcome"":{""accountGroup"":{""id"":""" & accountId.ToString() & """,""name"":""Основной""},""reason"":""Охрана склада""," &
                                           """recipient"":{""Наименование"":""" & recipient & """}},""payment"":{""sum"":""300"",""claimQueue"":{""name"":""в 1-ю очередь""}," &
                                           """doc"":{""num"":""7"",""name"":""Платежное поручение"",""date"":""07.03.2024""}},""commission"":{""thereIs"":false}}"))
            Dim claims = New CreditorRegistryDS()
            CreditorClaimBO.GetById(AccountTransactionBO.GetById(form._transactionId, Nothing).AccountTransaction.Single().cur_claim_id, claims, Nothing)
            Assert.Equal({"Охрана склада", "300"}, {claims.CreditorClaim.Single().claim, CDec(claims.CreditorClaim.Single().claim_sum).ToString("0")})
        End Using
    End Sub

    ' The same outcome reopened in its form and saved again: it keeps its one current claim.
    <Fact>
    Public Sub OutcomeSavedAgainKeepsItsOneCurrentClaim()
        Dim accountId = Guid.NewGuid(), recipient = "ООО Уборка " & accountId.ToString("N").Substring(0, 8)
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Основной', 1)", Nothing, accountId, _manProcId)
        LookupImportJobTests.NewContact(recipient, DBCommon.ContactType.Organization)
        GartaroState.CurrentUser = New Global.GARTARO.Domain.User With {.Id = Guid.NewGuid()}
        Dim model = "{""outcome"":{""accountGroup"":{""id"":""" & accountId.ToString() & """,""name"":""Основной""},""reason"":""Уборка склада""," &
                    """recipient"":{""Наименование"":""" & recipient & """}},""payment"":{""sum"":""200"",""claimQueue"":{""name"":""в 1-ю очередь""}," &
                    """doc"":{""num"":""8"",""name"":""Платежное поручение"",""date"":""11.03.2024""}},""commission"":{""thereIs"":false}}"
        Dim transactionId As Guid
        Using form As New OutcomeTransactionForm(_manProcId, Guid.Empty, Nothing)
            Assert.True(form.CreateOutcome(model))
            transactionId = form._transactionId
        End Using
        Dim claimId = AccountTransactionBO.GetById(transactionId, Nothing).AccountTransaction.Single().cur_claim_id
        Using form As New OutcomeTransactionForm(_manProcId, transactionId, Nothing)
            Assert.True(form.CreateOutcome(model))
        End Using
        Assert.Equal(claimId, AccountTransactionBO.GetById(transactionId, Nothing).AccountTransaction.Single().cur_claim_id)
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM CreditorClaim WHERE transaction_id = @p0", Nothing, transactionId)))
    End Sub

    ' A movement on a deposit account (group 4) of a debtor with neither a deposit nor a pledge
    ' account is left out of the accounting's "Итоги" (AccountSummaryView), which still load.
    <Fact>
    Public Sub DepositMovementWithNoDepositAccountIsLeftOutOfTheTotals()
        Dim accountId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Задатки', 4)", Nothing, accountId, _manProcId)
        DataAccess.Execute("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, date_created, amount) VALUES (@p0, @p1, 1, @p2, @p2, 500)", Nothing, Guid.NewGuid(), accountId, #3/5/2024#)

        GartaroState.CurrentUser = New Global.GARTARO.Domain.User With {.Id = Guid.NewGuid()}
        Dim totals = New AccountSummaryView(New GALRIRIX.Common.UI.Base.BaseView()).DataSource.Rows
        Assert.Equal(0, totals.Count)
    End Sub

    ' A bank statement of two documents (900 paid to the debtor's account own, 300 paid from it)
    ' loaded and imported through FormLoadingBankStatement's "Загрузить".
    Friend Shared Sub ImportStatement(ByVal manProcId As Guid, ByVal own As String)
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllLines(file, {"1CClientBankExchange", "ВерсияФормата=1.02",
            "СекцияДокумент=Платежное поручение", "Номер=3", "Дата=05.03.2024", "Сумма=900.00", "ПлательщикСчет=40702810999999999999", "Плательщик1=ООО Покупатель",
            "ПолучательСчет=" & own, "НазначениеПлатежа=Оплата", "КонецДокумента",
            "СекцияДокумент=Платежное поручение", "Номер=4", "Дата=07.03.2024", "Сумма=300.00", "ПлательщикСчет=" & own,
            "ПолучательСчет=40702810888888888888", "Получатель1=ООО Поставщик", "НазначениеПлатежа=Услуги", "КонецДокумента", "КонецФайла"}, Text.Encoding.GetEncoding(1251))
        Using form As New Global.GARTARO.Data.CS.ImportBankStatement.Forms.FormLoadingBankStatement(Guid.NewGuid(), manProcId, DBCommon.g_Connection, New BankStatementBridge())
            form.Show()
            form.LoadStatement(file)
            form.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = "Загрузить").PerformClick()
        End Using
        IO.File.Delete(file)
    End Sub

    ' The section's interpolation (InterpolateDatesForm over the analysis' figures): the date chosen
    ' gets the average of the dates beside it, stored.
    <Fact>
    Public Sub InterpolatedDateIsStored()
        Dim analysisId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Finanaliz (finanaliz_id, manproc_id, name, date_created) VALUES (@p0, @p1, 'Анализ', now())", Nothing, analysisId, _manProcId)
        For Each pair In {Tuple.Create(New Date(2021, 1, 1), 100.0), Tuple.Create(New Date(2022, 1, 1), 0.0), Tuple.Create(New Date(2023, 1, 1), 300.0)}
            DataAccess.Execute("INSERT INTO Finanaliz_data (data_id, finanaliz_id, date_pick, b300) VALUES (@p0, @p1, @p2, @p3)", Nothing, Guid.NewGuid(), analysisId, pair.Item1, pair.Item2)
        Next
        ProcedureJobTests.ClosingWindows(Sub() FinancialAnalysisHost.Interpolate(Nothing, analysisId),
                                         Sub(dialog) LookupImportJobTests.Find(Of Button)(dialog, "btnInterpolate").PerformClick())
        Assert.Equal({100.0, 200.0, 300.0}, FinanalizDataBO.GetList(analysisId).FinanalizData.Select(Function(f) f.b300))
    End Sub

End Class