Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.Interop
Imports GARTARO.Data.CS.ProcedureRegister

' A procedure passed to another manager: the main menu's «Экспорт процедуры» (FormExportProcedure)
' writes it to a file, and its «Импорт процедуры» (FormImportProcedure) reads the file in for the
' other manager, each form through its file dialog and «Далее >».
Public Class ProcedureExchangeTests
    Implements IClassFixture(Of DatabaseFixture)
    Implements IDisposable

    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 8)
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _receiverId As Guid = Guid.NewGuid()
    Private ReadOnly _messages As New List(Of String)

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Передатов', 'Иван', 'Ильич', TRUE), (@p1, 'Принятов', 'Пётр', 'Ильич', TRUE)", Nothing, _managerId, _receiverId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "exchange-" & _mark, _managerId)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
        If GAppContext.Instance.MainForm Is Nothing Then GAppContext.Instance.MainForm = New Form()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryJobTests.Unjoined()
    End Sub

    ' The work run while each message box it shows is noted and closes the windows then open.
    Private Sub NotingMessages(ByVal work As System.Action)
        ProcedureJobTests.ClosingWindows(work,
                                         Sub(f) If f.GetType().Name = "MessageBoxForm" Then _messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))),
                                         Function() Not Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "MessageBoxForm"))
        LookupImportJobTests.CheckDialogFault()
    End Sub

    ' The file dialog (Mono's own window, by its title) given the path as a user types it, then its
    ' «Save» or «Open»; then the form's act.
    Private Shared Sub InFileDialog(ByVal title As String, ByVal file As String, Optional ByVal [then] As System.Action = Nothing)
        LookupImportJobTests.WhenShown(Of Form)(Sub(dialog)
                                                   dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                                                   CType(dialog.AcceptButton, Button).PerformClick()
                                                   If [then] IsNot Nothing Then [then]()
                                               End Sub, title)
    End Sub

    ' «Выбрать всё» (or «Снять всё» and the one box named), «Далее >» and, the job done, the bar full
    ' and «Закрыть» pressed; what the form said.
    Private Shared Function Finish(ByVal form As Form, Optional ByVal only As String = Nothing) As String
        ClaimJobTests.Click(LookupImportJobTests.Find(Of LinkLabel)(form, If(only Is Nothing, "linkSelectAll", "linkUnselectAll")))
        If only IsNot Nothing Then LookupImportJobTests.Find(Of CheckBox)(form, only).Checked = True
        LookupImportJobTests.Find(Of Button)(form, "btnNext").PerformClick()
        Dim close = LookupImportJobTests.Find(Of Button)(form, "btnCancel")
        LookupImportJobTests.WaitUntil(Function() close.Text = "Закрыть" OrElse Not form.Visible, 60000)
        If Not form.Visible Then Return Nothing
        Dim bar = LookupImportJobTests.Find(Of ProgressBar)(form, "ProgressBar")
        Dim said = LookupImportJobTests.Find(Of Label)(form, "lblInfo").Text & " " & (bar.Value = bar.Maximum)
        close.PerformClick()
        Return said
    End Function

    ' «Экспорт процедуры» of the main menu on the procedure chosen in the main window; the file named
    ' in the dialog that «Далее >» opens.
    Private Function Export(ByVal info As CourtProcedureInfo, ByVal procedureId As Guid, Optional ByVal only As String = Nothing) As String
        Dim file = Path.Combine(Path.GetTempPath(), "exchange-" & _mark & "-" & Path.GetRandomFileName() & ".xml")
        Dim said As String = Nothing
        Dim view As New RegistryJobTests.MainView()
        Dim chosen = New GartaroState(view) With {.ProcedureID = procedureId, .DebtorID = info.Debtor.Id}
        GartaroState.Manager_ID = _managerId
        Dim menu = RegistryJobTests.Joined(Of MainMenuController)(view)
        LookupImportJobTests.WhenShown(Of FormExportProcedure)(Sub(form)
                                                                  InFileDialog("Экспорт данных по процедуре", file)
                                                                  said = Finish(form, only)
                                                              End Sub)
        NotingMessages(Sub() menu.ExportProcedure())
        Assert.Equal("Экспорт успешно завершен True", said)
        Assert.True(IO.File.Exists(file))
        Return file
    End Function

    ' «Импорт процедуры» for the receiver, its form made as MainMenuController.OpenProcedureImport makes
    ' it (this edition, "Про", gives the manager); the file chosen in its dialog as it opens. The menu
    ' then switches to the import the form keeps (through the WPF main window, which Mono can't load).
    Private Function Import(ByVal file As String, ByRef kept As ImportProcedure) As String
        Dim said As String = Nothing
        Using form As New FormImportProcedure("Про", Guid.Empty, _receiverId, GartaroState.DBMasterVersion.Version.ToString(), "Принятов Пётр Ильич")
            InFileDialog("Выберите файл для импорта", file, Sub() LookupImportJobTests.WhenShown(Of FormImportProcedure)(Sub(shown) said = Finish(shown)))
            NotingMessages(Sub() form.ShowDialog())
            kept = form.ImportProcedure
        End Using
        Return said
    End Function

    ' The rows of the query on the procedure (or its debtor), one string a row.
    Private Shared Function Rows(ByVal sql As String, ByVal id As Guid) As String()
        Dim table = DataAccess.Fill(New DataTable(), sql, Nothing, id)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    ' The claims with their registry lines and buildings, and the buildings, of a procedure.
    Private Const ClaimRows As String = "SELECT cr.queue, cr.part, cr.contact_id, cc.claim_sum, cc.claim_no, cc.include, b.name FROM CreditorClaim cc JOIN CreditorRegistry cr ON cr.registry_id = cc.registry_id " &
                                        "LEFT JOIN Building b ON b.building_id = cc.building_id WHERE cc.manproc_id = @p0 AND cr.manproc_id = @p0 ORDER BY 1, 2, 4"
    Private Const BuildingRows As String = "SELECT name FROM Building WHERE manproc_id = @p0"
    Private Shared ReadOnly Konkurs As New Guid("00000006-0000-0000-0000-000000000000")

    ' A builder's КП, and its building entered in its card.
    Private Function Builder(ByRef buildingId As Guid) As CourtProcedureInfo
        Dim info = CardJobTests.RegisterTyped(_managerId, _userId, Konkurs, "ООО Стройка " & _mark, "г. Тверь", "Арбитражный суд Тверской области")
        Dim deptors = DeptorBO.GetById(info.Debtor.Id, Nothing)
        deptors.Deptor(0).category = DeptorBO.BuilderCategory
        deptors.Deptor(0).inn = "6901000001"
        DeptorBO.Update(deptors)
        Using card As New ConstructionObjectForm(info.ManProcId, Guid.Empty)
            card.Show()
            card.Controls.OfType(Of TextBox)().First().Text = "Дом " & _mark
            CType(card.AcceptButton, Button).PerformClick()
        End Using
        buildingId = BuildingBO.GetByManProc(info.ManProcId).Building.Single().building_id
        Return info
    End Function

    ' A builder's КП with its building, premises claims (one repaid in its card), money claims of
    ' queues 3.1 (repaid, with a pledge), 3.2 and 10.2, current claims, workers, accounts, an
    ' accounting group with an income and an outcome, an estate item and a financial analysis; and a
    ' citizen's РИ with his passport. The receiver holds each row once, as the source held it.
    <Fact>
    Public Sub ProcedureIsPassedToAnotherManager()
        Dim realization As New Guid("0000000a-0000-0000-0000-000000000000")
        Dim buildingId As Guid
        Dim builder = Me.Builder(buildingId)
        Dim manProcId = builder.ManProcId
        Dim claims As New List(Of Guid)
        For Each claim In {Tuple.Create(100, 0, 2500D), Tuple.Create(100, 0, 3500D), Tuple.Create(3, 1, 10000D), Tuple.Create(3, 2, 20000D), Tuple.Create(10, 2, 30000D), Tuple.Create(11, 0, 400D), Tuple.Create(12, 0, 500D)}
            claims.Add(RegistryJobTests.RegisterClaim(manProcId, "Кредитор " & claims.Count & " " & _mark, CByte(claim.Item1), CByte(claim.Item2), claim.Item3, If(claim.Item1 = 100, buildingId, Guid.Empty)))
        Next
        RegistryJobTests.PayInTheCard(claims(0), manProcId, "Платёж дольщика")
        Dim registry As New CreditorRegistryDS()
        Dim payment = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(registry)
        payment.claim_id = claims(2)
        payment.date_paid = New Date(2024, 5, 1)
        payment.sum_paid = 1000
        payment.note = "Платёж кредитора"
        registry.CreditorClaimHistory.AddCreditorClaimHistoryRow(payment)
        CreditorClaimHistoryBO.Create(registry)
        Dim pledge = CreditorClaimPawnBO.NewCreditorClaimPawnRow(registry)
        pledge.claim_id = claims(2)
        pledge.contract = "Договор залога 7"
        pledge.pawn_sum = 5000
        registry.CreditorClaimPawn.AddCreditorClaimPawnRow(pledge)
        CreditorClaimPawnBO.Update(registry)
        Dim workers As New WorkerDS()
        For Each lastname In {"Трудов", "Работов"}
            Dim worker = workers.Worker.NewWorkerRow()
            worker.worker_id = Guid.NewGuid()
            worker.deptor_id = builder.Debtor.Id
            worker("lastname") = lastname
            worker("firstname") = "Пётр"
            worker.position = "Бухгалтер"
            workers.Worker.AddWorkerRow(worker)
        Next
        WorkerBO.Create(workers)
        Dim own = "40702810" & _mark & "0000"
        Dim debtorAccounts As New DeptorAccountDS()
        For Each number In {own, "40702810" & _mark & "0001"}
            Dim account = DeptorAccountBO.NewDeptorAccountRow(debtorAccounts)
            account.deptor_id = builder.Debtor.Id
            account.account = number
            debtorAccounts.DeptorAccount.AddDeptorAccountRow(account)
        Next
        DeptorAccountBO.Create(debtorAccounts)
        Dim accounts As New AccountDS()
        Dim group = AccountBO.NewAccountRow(accounts)
        group.manproc_id = manProcId
        group.account_group = CInt(GARTARO.Domain.AccountingGroupsEnum.MainAccount)
        accounts.Account.AddAccountRow(group)
        AccountBO.Create(accounts, 0)
        EstateAccountingJobTests.ImportStatement(manProcId, own)
        Dim estate As New ItemListDS()
        Dim item = ItemListBO.NewItemListRow(estate)
        item.manproc_id = manProcId
        item.name = "Склад " & _mark
        item.price_balance = 120000
        estate.ItemList.AddItemListRow(item)
        ItemListBO.Create(estate)
        EstateAccountingJobTests.EnterAnalysis(manProcId)
        DataAccess.Execute("UPDATE Finanaliz_data SET b300 = 1750 WHERE finanaliz_id IN (SELECT finanaliz_id FROM Finanaliz WHERE manproc_id = @p0)", Nothing, manProcId)

        Dim citizen = CardJobTests.RegisterTyped(_managerId, _userId, realization, "Гражданинов Г. Г. " & _mark, "г. Тверь", "Арбитражный суд Тверской области")
        Dim person = DeptorBO.GetById(citizen.Debtor.Id, Nothing)
        person.Deptor(0).passport_series = "2801"
        person.Deptor(0).passport_number = "654321"
        person.Deptor(0).passport_given = "УМВД по Тверской обл."
        person.Deptor(0).passport_code = "690-001"
        person.Deptor(0).passport_date = New Date(2010, 4, 5)
        DeptorBO.Update(person)

        For Each sent In {builder, citizen}
            Dim kept As ImportProcedure = Nothing
            Assert.Equal("Импорт успешно завершен True", Import(Export(sent, If(sent Is builder, Konkurs, realization)), kept))
            Assert.NotNull(kept)
        Next
        Assert.Empty(_messages)

        Dim received = ManagerProcedureBO.GetByManagerId(_receiverId).ManagerProcedure
        Assert.Equal(2, received.Count)
        Dim pairs = {builder, citizen}.Select(Function(s) Tuple.Create(s, received.Single(Function(r) r.procedure_id = If(s Is builder, Konkurs, realization)))).ToArray()
        For Each pair In pairs
            Dim debtor = "SELECT name, inn, category, passport_series, passport_number, passport_given, passport_code, passport_date FROM Deptor WHERE deptor_id = @p0"
            Assert.Equal(Rows(debtor, pair.Item1.Debtor.Id), Rows(debtor, pair.Item2.deptor_id))
        Next
        Dim source = manProcId, target = pairs(0).Item2.manproc_id
        For Each query In {"SELECT c.lastname, w.position FROM Worker w JOIN Contact c ON c.contact_id = w.contact_id WHERE w.deptor_id = (SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p0) ORDER BY 1",
                         "SELECT account FROM DeptorAccount WHERE deptor_id = (SELECT deptor_id FROM ManagerProcedure WHERE manproc_id = @p0) ORDER BY 1",
                         BuildingRows,
                         ClaimRows,
                         "SELECT h.sum_paid, h.date_paid, h.note, cc.claim_sum FROM CreditorClaimHistory h JOIN CreditorClaim cc ON cc.claim_id = h.claim_id WHERE cc.manproc_id = @p0 ORDER BY 3",
                         "SELECT p.contract, p.pawn_sum, cc.claim_sum FROM CreditorClaimPawn p JOIN CreditorClaim cc ON cc.claim_id = p.claim_id WHERE cc.manproc_id = @p0",
                         "SELECT name, price_balance FROM ItemList WHERE manproc_id = @p0",
                         "SELECT a.account_group, t.transaction_type, t.amount FROM AccountTransaction t JOIN Account a ON a.account_id = t.account_id WHERE a.manproc_id = @p0 AND t.transaction_type IN (1, 2) ORDER BY 2",
                         "SELECT f.name, d.date_pick, d.b300 FROM Finanaliz f JOIN Finanaliz_data d ON d.finanaliz_id = f.finanaliz_id WHERE f.manproc_id = @p0 ORDER BY 2"}
            Dim left = Rows(query, source)
            Assert.True(left.Any(), query)
            Assert.Equal(left, Rows(query, target))
        Next
        ' The received premises claim opens in its card, with its repayment on the «Погашение» tab.
        Dim premises = CreditorClaimBO.GetAllByManProcId(target).CreditorClaim.Single(Function(c) c._queue = 100 AndAlso c.claim_sum = 2500D)
        CardJobTests.AsLoggedIn(Sub()
                                    Using card As New CreditorClaimForm(premises.claim_id, target, False, False)
                                        card.Show()
                                        card.tabMain.SelectedTab = card.tbpHistory
                                        Assert.Equal({"Платёж дольщика"}, Enumerable.Range(0, card.ctlHistoryGrid.VisibleRowCount).Select(Function(row) CStr(card.ctlHistoryGrid(row, 5))))
                                    End Using
                                End Sub)
    End Sub

    ' Exported with «Реестр кредиторов» alone, a builder's premises claim comes with the main
    ' registry: its building, the claim and its registry line, each once.
    <Fact>
    Public Sub PremisesClaimComesWithTheRegistryAlone()
        Dim buildingId As Guid
        Dim builder = Me.Builder(buildingId)
        RegistryJobTests.RegisterClaim(builder.ManProcId, "Дольщик " & _mark, 100, 0, 2500D, buildingId)
        Dim kept As ImportProcedure = Nothing
        Assert.Equal("Импорт успешно завершен True", Import(Export(builder, Konkurs, "checkBoxRegistryCreditor"), kept))
        Assert.Empty(_messages)
        Dim target = ManagerProcedureBO.GetByManagerId(_receiverId).ManagerProcedure.Single().manproc_id
        For Each query In {BuildingRows, ClaimRows}
            Assert.Equal(Rows(query, builder.ManProcId), Rows(query, target))
        Next
    End Sub

    ' Exported with «Доходы и расходы» alone (notes not chosen), an account's income goes out without
    ' its notes, as its outcome does.
    <Fact>
    Public Sub IncomeGoesOutWithoutItsNotes()
        Dim info = CardJobTests.RegisterTyped(_managerId, _userId, Konkurs, "ООО Доходы " & _mark, "г. Тверь", "Арбитражный суд Тверской области")
        Dim accountId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Основной', 1)", Nothing, accountId, info.ManProcId)
        For Each kind In {1S, 2S}
            DataAccess.Execute("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, amount, notes) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                               Nothing, Guid.NewGuid(), accountId, kind, #3/5/2024#, If(kind = 1S, 900D, -300D), "note" & kind & "-" & _mark)
        Next
        Dim text = IO.File.ReadAllText(Export(info, Konkurs, "checkBoxIncome"))
        Assert.Contains(accountId.ToString(), text)
        Assert.DoesNotContain("-" & _mark, text)
    End Sub

    ' A file that is no export: the import form says so, the program goes on, and no procedure is
    ' switched to.
    <Fact>
    Public Sub FileOfNoExportIsRefused()
        Dim file = Path.Combine(Path.GetTempPath(), "exchange-" & _mark & ".xml")
        IO.File.WriteAllText(file, "<Письмо>Не выгрузка</Письмо>")
        Dim kept As ImportProcedure = Nothing
        Assert.Null(Import(file, kept))
        Assert.Null(kept)
        Assert.Equal({"Версия импортируемой базы не совпадает с текущей версией программы"}, _messages)
        Assert.Empty(ManagerProcedureBO.GetByManagerId(_receiverId).ManagerProcedure)
    End Sub
End Class
