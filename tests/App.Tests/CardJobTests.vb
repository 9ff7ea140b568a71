Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GARTARO.Data.CS.ProcedureRegister

' The procedure, debtor and manager cards as the program opens them: a procedure registered through
' its registration form, the debtor's card and bank cards, the workers, the manager's card and list,
' the password and the users' roles.
Public Class CardJobTests
    Implements IClassFixture(Of DatabaseFixture), IDisposable

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex, inn, a_index, a_city, h_index, memberof, member_no, efir_regnum, sro_address) " &
                           "VALUES (@p0, 'Карточкин', 'Павел', 'Ильич', TRUE, '772200112206', '170100', 'г. Тверь', '170100', 'СРО АУ', '77', '12345', 'г. Москва')", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "card-" & _userId.ToString("N"), _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, _procedureId, "Наблюдение " & _procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority) VALUES (@p0, @p1, 'Опубликовать сообщение', 1)", Nothing, Guid.NewGuid(), _procedureId)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
    End Sub

    ' The controller a test joined leaves the program's shared state as it found it.
    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryJobTests.Unjoined()
    End Sub

    Private Shared Function Row(ByVal sql As String, ByVal ParamArray args() As Object) As DataRow
        Return DataAccess.Fill(New DataTable(), sql, Nothing, args).Rows.Cast(Of DataRow)().Single()
    End Function

    ' What the login leaves for the cards: the licence (its id is the services' token), its debtor
    ' limit (none here) and the Russian system's culture the masks and pickers read.
    Friend Shared Sub AsLoggedIn(ByVal work As System.Action, Optional ByVal maxDebtors As Integer = 0)
        Dim saved = StartupModule.PendingConfig
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        LicenseService.License = New GARTARO.ServerLicense.Models.license_unpacked()
        StartupModule.PendingConfig = New LicenseInfo("Карточкин", "Ильич", "Павел", "", Date.Today.AddYears(1), True, maxDebtors, Date.Today.AddYears(1), "", "")
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("ru-RU")
        Try
            work()
        Finally
            LicenseService.License = Nothing
            StartupModule.PendingConfig = saved
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' The typed-in procedure (ProcedureRegistrar's ProcedureCreateForm, then its SaveProcedure).
    Private Function RegisterTyped(ByVal debtorName As String, ByVal address As String, ByVal court As String, Optional ByVal procedureId As Guid = Nothing) As CourtProcedureInfo
        Return RegisterTyped(_managerId, _userId, If(procedureId = Guid.Empty, _procedureId, procedureId), debtorName, address, court)
    End Function

    ' The same for the manager, user and procedure type of any test.
    Friend Shared Function RegisterTyped(ByVal managerId As Guid, ByVal userId As Guid, ByVal procedureId As Guid, ByVal debtorName As String, ByVal address As String, ByVal court As String) As CourtProcedureInfo
        Dim info As New CourtProcedureInfo()
        Using form As New ProcedureCreateForm(info, managerId, True, True)
            form.Show()
            form.cmbProcedureType.SelectedItem = form.cmbProcedureType.Items.Cast(Of ProcedureDS.ProcedureRow)().Single(Function(p) p.procedure_id = procedureId)
            form.txtShortName.Text = debtorName
            form.txtAddress.Text = address
            form.txtCaseNumber.Text = "А66-" & debtorName.Length & "/2024"
            form.txtOrderDate.Text = "01.03.2024"
            form.txtCourt.Text = court
            form.btnRegister.PerformClick()
            Assert.Equal(GARTARO.Domain.FormStep.RegisterProcedure, form.NextAction)
            info = form.CourtProcInfo
        End Using
        Call New ProcedureRegistrar(managerId, userId).SaveProcedure(info)
        Return info
    End Function

    ' A procedure typed in: registered with the debtor's address and the court named (a court
    ' contact made for a new name, found for a known one), with the action statuses of its type.
    <Fact>
    Public Sub TypedProcedureIsRegisteredWithCourtAndAddress()
        Dim court = "Арбитражный суд Тверской области " & _procedureId.ToString("N")
        Dim info = RegisterTyped("ООО Тверь", "170100, Тверская обл., г. Тверь, ул. Мира, д. 1", court)
        Dim procedure = Row("SELECT mp.procedure_id, mp.verdict_id, mp.procedure_start, c.lastname FROM ManagerProcedure mp JOIN Contact c ON c.contact_id = mp.contact_id WHERE mp.manproc_id = @p0", info.ManProcId)
        Assert.Equal({CObj(_procedureId), "А66-9/2024", #3/1/2024#, court}, procedure.ItemArray)
        Dim debtor = Row("SELECT name, post_index, city, a_address FROM Deptor WHERE deptor_id = @p0", info.Debtor.Id)
        Assert.Equal({"ООО Тверь", "170100"}, {debtor("name"), debtor("post_index")})
        Assert.Contains("Тверь", debtor("city").ToString())
        Assert.Contains("Мира", debtor("a_address").ToString())
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ActionStatus WHERE manproc_id = @p0", Nothing, info.ManProcId)))

        Dim second = RegisterTyped("ООО Тверь-2", "", court)
        Assert.Equal(Row("SELECT contact_id FROM ManagerProcedure WHERE manproc_id = @p0", info.ManProcId)(0), Row("SELECT contact_id FROM ManagerProcedure WHERE manproc_id = @p0", second.ManProcId)(0))
    End Sub

    ' A registered property realization (RI) moved to the debt restructuring (RD) as the procedure
    ' card saves the move (ManagerProcedureForm after ProcedureMoveToRdForm): the procedure keeps its
    ' id and takes the new type with that type's actions.
    <Fact>
    Public Sub RealizationIsMovedToRestructuringInPlace()
        Dim ri As New Guid("0000000a-0000-0000-0000-000000000000"), rd As New Guid("00000009-0000-0000-0000-000000000000")
        Dim actionId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority) VALUES (@p0, @p1, 'План реструктуризации', 1)", Nothing, actionId, rd)
        Dim info = RegisterTyped("Гражданин " & actionId.ToString("N"), "", "", ri)
        Dim moved = ManagerProcedureBO.GetByManProcId(info.ManProcId)
        moved.ManagerProcedure(0).procedure_id = rd
        ManagerProcedureBO.MoveRIToRD(moved, GartaroState.CurrentUser, Sub(newPath, oldPath) Assert.Fail(oldPath))

        Assert.Equal(CObj(rd), Row("SELECT procedure_id FROM ManagerProcedure WHERE manproc_id = @p0", info.ManProcId)(0))
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ActionStatus WHERE manproc_id = @p0 AND action_id = @p1", Nothing, info.ManProcId, actionId)))
    End Sub

    ' The licence's limit of debtors holds on the typed-in path: with the manager's debtors at the
    ' limit the registration is refused and no debtor made.
    <Fact>
    Public Sub TypedDebtorOverTheLicenceLimitIsRefused()
        Dim saved = StartupModule.PendingConfig
        StartupModule.PendingConfig = New LicenseInfo("Карточкин", "Ильич", "Павел", "", Date.Today.AddYears(1), True, 1, Date.Today.AddYears(1), "", "")
        Try
            RegisterTyped("ООО Первое", "", "")
            Dim failure = Assert.Throws(Of InvalidOperationException)(Sub() RegisterTyped("ООО Второе", "", ""))
            Assert.Equal(ProcedureSelectionForm.LicenceLimitWarning, failure.Message)
            Assert.Equal(1, DeptorBO.GetByManagerId(_managerId, True).Deptor.Count)
        Finally
            StartupModule.PendingConfig = saved
        End Try
    End Sub

    ' The debtor's card (UCMainDebtorProps opens it for the procedure): built with its button
    ' images, it shows the registered debtor and keeps what is changed on OK.
    <Fact>
    Public Sub DebtorCardIsSaved()
        Dim info = RegisterTyped("ООО Карта", "170100, Тверская обл., г. Тверь, ул. Мира, д. 1", "")
        Dim messages As New List(Of String)
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(info.ManProcId)
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                Assert.Equal("ООО Карта", card.txtName.Text)
                                                                card.txtCity.Text = "г. Ржев"
                                                                card.txtINN.Text = "6901000007"
                                                                Assert.True(card.btnOk.Enabled)
                                                                card.btnOk.PerformClick()
                                                            End Sub, Sub(f) If f IsNot card Then messages.Add(f.Text))
                       End Using
                   End Sub)
        Assert.Empty(messages)
        Dim debtor = Row("SELECT city, inn FROM Deptor WHERE deptor_id = @p0", info.Debtor.Id)
        Assert.Equal({"г. Ржев", "6901000007"}, {debtor("city"), debtor("inn")})
    End Sub

    ' The debtor card's tax office «Выбрать…» (UCObjectPicker's link) opens the contacts lookup on
    ' the card; the tax office double-clicked there is shown and kept on OK.
    <Fact>
    Public Sub TaxOfficeIsChosenThroughTheLookup()
        LookupFiltersSetup.Init()
        Dim name = "ИФНС № 1 " & _procedureId.ToString("N")
        Dim taxId = LookupImportJobTests.NewContact(name, DBCommon.ContactType.Налоговая_инспекция)
        Dim info = RegisterTyped("ООО Налоговая", "", "")
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(info.ManProcId)
                           card.Show()
                           Choose(card.linkIFNS, _procedureId.ToString("N"), name)
                           Assert.Equal(name, card.linkIFNS.txtText.Text)
                           card.txtINN.Text = "6901000007"
                           ProcedureJobTests.ClosingWindows(Sub() card.btnOk.PerformClick())
                       End Using
                   End Sub)
        Assert.Equal(CObj(taxId), Row("SELECT ifns_id FROM Deptor WHERE deptor_id = @p0", info.Debtor.Id)(0))
    End Sub

    ' «Выбрать…» of the picker: in the lookup it opens (on the page given, if one is), the row of the
    ' name found by the search text is double-clicked.
    Friend Shared Sub Choose(ByVal picker As UCObjectPicker, ByVal search As String, ByVal name As String, Optional ByVal page As String = Nothing)
        LookupImportJobTests.WhenShown(Of StandartLookup.FormLookup)(
            Sub(lookup)
                ' The first page's list is in before another page is chosen, as a user sees it: a page
                ' chosen while the first still loads is given the first page's list.
                LookupImportJobTests.WaitUntil(Function() lookup.MyState.Source IsNot Nothing)
                If page IsNot Nothing Then
                    Dim pages = LookupImportJobTests.Find(Of ListBox)(lookup, "listBoxFilters")
                    pages.SelectedItem = pages.Items.Cast(Of LookupFilter)().First(Function(f) f.ToString() = page)
                End If
                lookup.SetSearchText(search)
                Dim grid = LookupImportJobTests.Find(Of BaseXceedListControl)(lookup, "ContentViewGrid").Grid
                LookupImportJobTests.WaitUntil(Function() lookup.GetTextInGrid().SequenceEqual({name}) AndAlso grid.DataRows(0).ClientRectangle.Height > 0)
                Dim row = grid.DataRows(0).ClientRectangle
                DoubleClick(grid, row.Right - 20, row.Top + 5)
            End Sub)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(picker.lnkOpen, {EventArgs.Empty})
        LookupImportJobTests.CheckDialogFault()
    End Sub

    ' A double-click at the point of the grid, as the mouse gives it: the window's messages of a press,
    ' a release, a press again and a release.
    Friend Shared Sub DoubleClick(ByVal grid As Control, ByVal x As Integer, ByVal y As Integer)
        For Each msg In {&H201, &H202, &H203, &H202}
            Dim m = Message.Create(grid.Handle, msg, New IntPtr(1), New IntPtr(y << 16 Or x))
            GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {m})
        Next
    End Sub

    ' The manager's card loads the data showcase's login and password into the boxes the designer
    ' made and saves them back with what was changed.
    <Fact>
    Public Sub ManagerCardIsLoadedAndSaved()
        DataAccess.Execute("UPDATE Manager SET rsit_login = 'cst:_kabinet', rsit_password = @p1 WHERE manager_id = @p0", Nothing, _managerId, Util.EncriptString("секрет"))
        Dim loaded As String() = Nothing, messages As New List(Of String)
        AddHandler Alert.SendError, Sub(o, e) messages.Add(CType(e, Alert.ErrorEventArgs).Exception.ToString())
        AsLoggedIn(Sub()
                       Using card As New ManagerEditForm(_managerId, False)
                           AddHandler card.Shown, Sub()
                                                      loaded = {card.tbDordadorLogin.Text, card.tbDordadorPassword.Text}
                                                      card.tbDordadorLogin.Text = "kabinet2"
                                                      card.tbPhone.Text = "8-4822-000000"
                                                      card.btnOk.PerformClick()
                                                  End Sub
                           Dim result As DialogResult
                           ProcedureJobTests.ClosingWindows(Sub() result = card.ShowDialog(), Sub(f) If f IsNot card Then messages.Add(f.Text & ":" & CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))))
                           Assert.Equal(DialogResult.OK, result)
                       End Using
                   End Sub)
        Assert.Equal("", String.Join(vbLf, messages))
        Assert.Equal({"kabinet", "секрет"}, loaded)
        Dim manager = Row("SELECT rsit_login, phone FROM Manager WHERE manager_id = @p0", _managerId)
        Assert.Equal({"cst:_kabinet2", "8-4822-000000"}, {manager("rsit_login"), manager("phone")})
    End Sub

    ' The managers' list ("Свойства" on the current row) opens the card of the row's manager.
    <Fact>
    Public Sub ManagerListOpensTheCurrentManager()
        Dim opened As Guid = Guid.Empty
        AsLoggedIn(Sub()
                       Using list As New ManagerListForm(False)
                           Dim errs As New List(Of String)
                           AddHandler Alert.SendError, Sub(o, e) errs.Add(CType(e, Alert.ErrorEventArgs).Exception.ToString())
                           ProcedureJobTests.ClosingWindows(Sub() list.Show())
                           Assert.Empty(errs)
                           Dim grid = list.ManagerList.Grid
                           Assert.Equal("memberof", grid.GroupTemplates.Cast(Of Xceed.Grid.Group)().Single().GroupBy)
                           grid.CurrentRow = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Single(Function(r) CType(grid.DataSource, ManagerDS.ManagerDataTable)(r.Index).manager_id = _managerId)
                           ProcedureJobTests.ClosingWindows(Sub() list.Controller.DoCommand("EditManager"),
                                                            Sub(f) If TypeOf f Is ManagerEditForm Then opened = CType(f, ManagerEditForm).ManagerGuid)
                       End Using
                   End Sub)
        Assert.Equal(_managerId, opened)
    End Sub

    ' The managers' list, opened and regrouped twice («Группировать по» → «нет» → «СРО»), each a
    ' reload of its grid: one double-click on the manager's row opens the manager's card once.
    <Fact>
    Public Sub ManagerListOpensOneCardPerDoubleClick()
        Dim cards As New HashSet(Of Form)
        AsLoggedIn(Sub()
                       Using list As New ManagerListForm(False)
                           list.Show()
                           LookupImportJobTests.WaitUntil(Function() list.toolbarMain.Controls.OfType(Of ComboBox)().Any())
                           Dim box = list.toolbarMain.Controls.OfType(Of ComboBox)().Single()
                           For Each item In {"нет", "СРО"}
                               box.SelectedItem = box.Items.Cast(Of Object)().Single(Function(i) i.ToString() = item)
                           Next
                           Dim grid = list.ManagerList.Grid
                           Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Single(Function(r) CType(grid.DataSource, ManagerDS.ManagerDataTable)(r.Index).manager_id = _managerId)
                           row.BringIntoView()
                           LookupImportJobTests.WaitUntil(Function() row.ClientRectangle.Height > 0)
                           ProcedureJobTests.ClosingWindows(Sub() DoubleClick(grid, row.ClientRectangle.Left + 20, row.ClientRectangle.Top + 5), Sub(f) If TypeOf f Is ManagerEditForm Then cards.Add(f))
                       End Using
                   End Sub)
        Assert.Equal({_managerId}, cards.Cast(Of ManagerEditForm)().Select(Function(c) c.ManagerGuid))
    End Sub

    ' The letterhead chosen on the manager's card: the preview lays out the chosen header document,
    ' and a document's field ПАУ.ДОКУМЕНТ.Шапка of a registered procedure gets it with the debtor.
    <Fact>
    Public Sub ChosenLetterheadIsPreviewedAndPutIntoDocuments()
        Dim preview As String = Nothing
        AsLoggedIn(Sub()
                       Using card As New ManagerEditForm(_managerId, False)
                           AddHandler card.Shown, Sub()
                                                      card.cmbHeaders.SelectedValue = New Guid("00003002-0000-0000-0000-000000000000")
                                                      card.GetType().GetMethod("PreviewHeader", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(card, {Nothing, Nothing})
                                                      card.cmbHeaders.SelectedValue = New Guid("00003001-0000-0000-0000-000000000000")
                                                      card.btnOk.PerformClick()
                                                  End Sub
                           ProcedureJobTests.ClosingWindows(Sub() card.ShowDialog(), Sub(f) If TypeOf f Is DocumentHeaderPreview.FormHeaderPreview Then preview = f.Controls(0).Text)
                       End Using
                   End Sub)
        Assert.Equal({"Карточкин Павел Ильич", "СРО АУ"}, preview.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries))

        Dim bankruptcy = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy)
        Dim info = RegisterTyped("ООО Шапка " & _procedureId.ToString("N"), "170100, г. Тверь, ул. Мира, д. 2", "Арбитражный суд " & _procedureId.ToString("N"), bankruptcy)
        DataAccess.Execute("UPDATE Deptor SET fullname = @p1, inn = '6901000001' WHERE deptor_id = @p0", Nothing, info.Debtor.Id, "Общество Шапка")
        Dim archived = ImportJobTests.GenerateFromTemplate("", "ДОКУМЕНТ.Шапка", info.ManProcId, _managerId, bankruptcy, info.Debtor.Id)
        Dim content = Text.Encoding.UTF8.GetString(ZippedData.Extract(CType(archived("document"), Byte())))
        Assert.Contains("Общество Шапка", Net.WebUtility.HtmlDecode(content))
        Assert.Contains("ИНН 6901000001", Net.WebUtility.HtmlDecode(content))
    End Sub

    ' "Сменить пароль": the profile takes the current password and the new one twice; the login's
    ' check then accepts the new one and no longer the old.
    <Fact>
    Public Sub PasswordIsChanged()
        DataAccess.Execute("UPDATE UserList SET password = @p1 WHERE user_id = @p0", Nothing, _userId, Util.ComputeHashValue(Settings.Instance.DefaultUserPassword))
        Dim login = "card-" & _userId.ToString("N")
        Using profile As New UserProfileForm(_userId, True)
            profile.Show()
            profile.txtOldPassword.Text = Settings.Instance.DefaultUserPassword
            profile.txtNewPassword.Text = "Новый-пароль-1"
            profile.txtConfirmPassword.Text = "Новый-пароль-1"
            profile.btnChangePassword.PerformClick()
            Assert.Equal(DialogResult.OK, profile.DialogResult)
        End Using
        Assert.True(UserBO.IsValidLoginPassword(login, Util.ComputeHashValue("Новый-пароль-1")))
        Assert.False(UserBO.IsValidLoginPassword(login, Util.ComputeHashValue(Settings.Instance.DefaultUserPassword)))
    End Sub

    ' A wrong current password changes nothing.
    <Fact>
    Public Sub PasswordIsKeptWithoutTheCurrentOne()
        Dim hash = Util.ComputeHashValue("старый")
        DataAccess.Execute("UPDATE UserList SET password = @p1 WHERE user_id = @p0", Nothing, _userId, hash)
        Using profile As New UserProfileForm(_userId, False)
            profile.Show()
            profile.txtOldPassword.Text = "не тот"
            profile.txtNewPassword.Text = "новый"
            profile.txtConfirmPassword.Text = "новый"
            ProcedureJobTests.ClosingWindows(Sub() profile.btnChangePassword.PerformClick())
        End Using
        Assert.True(UserBO.IsValidLoginPassword("card-" & _userId.ToString("N"), hash))
    End Sub

    ' The users' list outside the enterprise edition (UserListForm, given the manager's id): a
    ' role chosen for a user is given in the default group.
    <Fact>
    Public Sub UserListGivesARole()
        Dim managerId = GartaroState.Manager_ID
        GartaroState.Manager_ID = _managerId
        Try
            Using list As New UserListForm()
                list.Show()
                Dim grid = list.Controls.OfType(Of DataGridView)().Single()
                Assert.Equal(3, grid.Columns.Count)
                Dim row = grid.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "card-" & _userId.ToString("N"))
                row.Cells(2).Value = CType(grid.Columns(2), DataGridViewComboBoxColumn).Items(1)
            End Using
        Finally
            GartaroState.Manager_ID = managerId
        End Try
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ProjectGroupUserRole r JOIN ProjectGroup g ON g.project_group_id = r.project_group_id WHERE r.user_id = @p0 AND g.is_default", Nothing, _userId)))
    End Sub

    ' Runs the work while a timer hands each window it opens to answer (a card to fill, a question).
    Friend Shared Sub Answering(ByVal answer As Action(Of Form), ByVal work As System.Action)
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub() Application.OpenForms.Cast(Of Form)().ToList().ForEach(answer)
            timer.Start()
            work()
        End Using
    End Sub

    ' Yes to a question box (Mono's MessageBoxForm).
    Private Shared Sub SayYes(ByVal f As Form)
        If f.GetType().Name = "MessageBoxForm" Then f.Controls.OfType(Of Button)().First(Function(b) {"Yes", "&Yes", "Да"}.Contains(b.Text)).PerformClick()
    End Sub

    ' The debtor's workers (MainMenuController.OpenDebtorCard): a worker added through his card,
    ' edited, dismissed and deleted from the window's toolbar, each kept in the database.
    <Fact>
    Public Sub WorkersAreAddedEditedDismissedAndDeleted()
        Dim info = RegisterTyped("ООО Работа", "", "")
        Dim fill = Sub(f As Form)
                       Dim card = TryCast(f, C.WorkerCard)
                       If card Is Nothing Then Return
                       If card.txtLastName.Text = "" Then card.txtLastName.Text = "Трудов"
                       card.txtFirstName.Text = "Пётр"
                       card.txtPosition.Text = If(card.txtPosition.Text = "", "Бухгалтер", "Главный бухгалтер")
                       card.btnOk.PerformClick()
                   End Sub
        Dim worker = Function() Row("SELECT w.worker_id, w.position, w.fired, w.date_fired, c.lastname FROM Worker w JOIN Contact c ON c.contact_id = w.contact_id WHERE w.deptor_id = @p0", info.Debtor.Id)
        Using window As New C.ArbitrMainForm(info.Debtor.Id, info.ManProcId)
            window.Show()
            Dim press = Sub(key As String) Answering(Sub(f)
                                                          fill(f)
                                                          SayYes(f)
                                                      End Sub, Sub() window.toolBarWorker.Items(key).PerformClick())
            press(WorkerNames.NewWorkerKey)
            Assert.Equal({"Бухгалтер", "Трудов"}, {worker()("position"), worker()("lastname")})
            press(WorkerNames.WorkerPropertiesKey)
            Assert.Equal("Главный бухгалтер", worker()("position"))
            press(WorkerNames.FiredWorkersKey)
            Assert.Equal({CObj(True), Date.Today}, {worker()("fired"), worker()("date_fired")})
            press(WorkerNames.DeleteWorkerKey)
        End Using
        Assert.Equal(0L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Worker WHERE deptor_id = @p0", Nothing, info.Debtor.Id)))
    End Sub

    ' The debtor's bank cards (the debtor card's "Карты"): a card added through its card's page
    ' bridge, blocked, its handover act printed (the act's file names the card) and deleted with the
    ' grid's Delete key.
    <Fact>
    Public Sub BankCardsAreSavedBlockedPrintedAndDeleted()
        Dim info = RegisterTyped("ООО Банковские карты", "", "")
        Dim bankruptcy = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Bankruptcy)
        Dim card = "{""bankName"":""ПАО Банк"",""bankAddress"":"""",""bankAccount"":""40817810000000000009"",""cardNumber"":""4276 0000 0000 0001""," &
                   """cardValidDate"":""12/27"",""cardStatus"":""0"",""isCardVirtual"":false,""cardGivenDate"":"""",""isCardGiven"":false,""notes"":""""}"
        Dim stored = Function() Row("SELECT card_num, card_status FROM DebtorBankCard WHERE debtor_id = @p0", info.Debtor.Id)
        Dim folder = Settings.Instance.TempFolder
        Dim started = Date.Now.AddSeconds(-1)
        Using cards As New DebtorCardsForm(info.Debtor.Id, bankruptcy, info.ManProcId)
            Dim answer = Sub(f As Form)
                             If TypeOf f Is DebtorBankCardForm Then CType(f, DebtorBankCardForm).SaveDebtorCardExternal(card)
                             SayYes(f)
                         End Sub
            Answering(answer, Sub()
                                  cards.Show()
                                  cards.btnAddDebtorCard.PerformClick()
                              End Sub)
            Assert.Equal({"4276 0000 0000 0001", "0"}, {stored()("card_num"), stored()("card_status")})
            cards.CardGrid.Grid.SelectedRows.Add(cards.CardGrid.Grid.DataRows(0))
            Answering(answer, Sub() cards.btnBlockCard.PerformClick())
            Assert.Equal("2", stored()("card_status"))
            Answering(answer, Sub() cards.btnBankTransferCertificate.PerformClick())
            Dim act = Directory.GetFiles(folder, "BankCardTransferAct_*").Where(Function(f) File.GetLastWriteTime(f) >= started).Single()
            Assert.Contains("4276 0000 0000 0001", File.ReadAllText(act))
            cards.CardGrid.Grid.SelectedRows.Add(cards.CardGrid.Grid.DataRows(0))
            Answering(answer, Sub() cards.Controller.DoCommand("BDelete"))
        End Using
        Assert.Equal(0L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM DebtorBankCard WHERE debtor_id = @p0", Nothing, info.Debtor.Id)))
    End Sub

    ' The creditors' import from Excel (MainMenuController's import) opens at its first step, with
    ' the three stage images (running, done, failed) its progress shows.
    <Fact>
    Public Sub CreditorImportWindowOpens()
        Using import As New GALRIRIX.GARTARO.Interop.FormCreditorImport()
            import.Show()
            Assert.True(import.Controls.Find("pnlPage1", True).Single().Visible)
            Dim images = CType(import.GetType().GetProperty("ImageList1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(import), ImageList)
            Assert.Equal(3, images.Images.Count)
        End Using
    End Sub

    ' A new debtor entered in the debtor card (the procedure card's debtor link) counts against the
    ' licence's limit as well: at the limit the card warns and stores nothing.
    <Fact>
    Public Sub NewDebtorOverTheLicenceLimitIsRefused()
        RegisterTyped("ООО Единственное", "", "")
        Dim messages As New List(Of String)
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(_managerId, Guid.Empty, _procedureId)
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                card.txtName.Text = "ООО Второе"
                                                                card.txtFullName.Text = "ООО Второе"
                                                                card.txtINN.Text = "6901000007"
                                                                card.btnOk.PerformClick()
                                                            End Sub, Sub(f) If f IsNot card Then messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))))
                       End Using
                   End Sub, 1)
        Assert.Equal({ProcedureSelectionForm.LicenceLimitWarning}, messages)
        Assert.Equal(1, DeptorBO.GetByManagerId(_managerId, True).Deptor.Count)
    End Sub

    ' A new debtor's card: an account added in it ("Добавить", FormDebtorAccount) is stored with
    ' the debtor when the card is saved.
    <Fact>
    Public Sub NewDebtorIsStoredWithTheAccountAdded()
        Dim view As New GALRIRIX.Common.UI.Base.BaseView()
        view.State = New GartaroState(view)
        GartaroState.Manager_ID = _managerId
        RegistryJobTests.Joined(Of MainMenuController)(New RegistryJobTests.MainView() With {.State = view.State})
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(_managerId, Guid.Empty, _procedureId)
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                card.txtName.Text = "ООО Со счётом"
                                                                card.txtFullName.Text = "ООО Со счётом"
                                                                card.txtINN.Text = "6901000007"
                                                                CType(card.tabAccount.Parent, TabControl).SelectedTab = card.tabAccount
                                                            End Sub)
                           EstateBankJobTests.TypingAccount(Sub() card.AccountAddButton.PerformClick(), "40702810900000000003", "Банк Нового")
                           ProcedureJobTests.ClosingWindows(Sub() card.btnOk.PerformClick())
                       End Using
                   End Sub)
        Dim debtor = DeptorBO.GetByManagerId(_managerId, True).Deptor.Single(Function(d) d.name = "ООО Со счётом")
        Assert.Equal("40702810900000000003", DeptorAccountBO.GetByDeptorId(debtor.deptor_id).DeptorAccount.Single().account)
    End Sub

    ' An account's bank renamed through the account's card ("Изменить", FormDebtorAccount): the
    ' debtor card's list shows the bank's new name.
    <Fact>
    Public Sub EditedAccountIsListedWithItsBanksNewName()
        Dim view As New GALRIRIX.Common.UI.Base.BaseView()
        view.State = New GartaroState(view)
        GartaroState.Manager_ID = _managerId
        RegistryJobTests.Joined(Of MainMenuController)(New RegistryJobTests.MainView() With {.State = view.State})
        Dim listed As String = Nothing
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(_managerId, Guid.Empty, _procedureId)
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                CType(card.tabAccount.Parent, TabControl).SelectedTab = card.tabAccount
                                                            End Sub)
                           EstateBankJobTests.TypingAccount(Sub() card.AccountAddButton.PerformClick(), "40702810900000000004", "Банк Прежний")
                           card.lstAccounts.Items(0).Selected = True
                           EstateBankJobTests.TypingAccount(Sub() card.btnAccountProps.PerformClick(), "40702810900000000004", "Банк Новый")
                           listed = card.lstAccounts.Items(0).Text
                       End Using
                   End Sub)
        Assert.Equal("Банк Новый", listed)
    End Sub

    ' A citizen typed in (the realization of a citizen's property): his debtor card opens with the
    ' surname, name and patronymic of the name typed, and OK enabled.
    <Fact>
    Public Sub TypedCitizenOpensWithHisNames()
        Dim info = RegisterTyped("Гражданов Иван Петрович", "", "", New Guid("0000000a-0000-0000-0000-000000000000"))
        Dim shown As String() = Nothing, enabled As Boolean
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(info.ManProcId)
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                shown = {card.tbPhysicalLastName.Text, card.tbPhysicalFirstName.Text, card.tbPhysicalMiddlename.Text}
                                                                enabled = card.btnOk.Enabled
                                                            End Sub)
                       End Using
                   End Sub)
        Assert.Equal({"Гражданов", "Иван", "Петрович"}, shown)
        Assert.True(enabled)
    End Sub

    ' A new citizen's debtor card: a man typed in whose 65th birthday is tomorrow is not marked as a
    ' pensioner.
    <Fact>
    Public Sub CitizenBeforeHisPensionBirthdayIsNoPensioner()
        Dim pensioner As Boolean = True
        AsLoggedIn(Sub()
                       Using card As New DebtorPropertiesForm(_managerId, Guid.Empty, New Guid("0000000a-0000-0000-0000-000000000000"))
                           ProcedureJobTests.ClosingWindows(Sub()
                                                                card.Show()
                                                                card.rbPhysicalMan.Checked = True
                                                                card.mtbPhysicalDateBirth.Text = Date.Today.AddYears(-65).AddDays(1).ToString("ddMMyyyy")
                                                                pensioner = card.rbIsPensioner.Checked
                                                            End Sub)
                       End Using
                   End Sub)
        Assert.False(pensioner)
    End Sub

    ' The workers window sorted by name: "Уволить" dismisses the worker on the row selected, not
    ' the one that stood on that row before the sort.
    <Fact>
    Public Sub SortedWorkersDismissTheSelectedOne()
        Dim info = RegisterTyped("ООО Сортировка", "", "")
        Dim chosen As String, first As String
        Using window As New C.ArbitrMainForm(info.Debtor.Id, info.ManProcId)
            window.Show()
            For Each name In {"Яковлев", "Абрамов"}
                Answering(Sub(f)
                              Dim card = TryCast(f, C.WorkerCard)
                              If card Is Nothing OrElse card.txtLastName.Text <> "" Then Return
                              card.txtLastName.Text = name
                              card.btnOk.PerformClick()
                          End Sub, Sub() window.toolBarWorker.Items(WorkerNames.NewWorkerKey).PerformClick())
            Next
            Dim grid = window.Controls.OfType(Of DataGridView)().Single()
            first = CStr(grid.Rows(0).Cells(0).Value)
            ' Sorted so that the worker listed first comes last.
            grid.Sort(grid.Columns(0), If(String.CompareOrdinal(first, CStr(grid.Rows(1).Cells(0).Value)) < 0, System.ComponentModel.ListSortDirection.Descending, System.ComponentModel.ListSortDirection.Ascending))
            grid.ClearSelection()
            grid.Rows(0).Selected = True
            chosen = CStr(grid.Rows(0).Cells(0).Value)
            Answering(AddressOf SayYes, Sub() window.toolBarWorker.Items(WorkerNames.FiredWorkersKey).PerformClick())
        End Using
        Assert.NotEqual(first, chosen)
        Dim fired = DataAccess.Fill(New DataTable(), "SELECT c.lastname FROM Worker w JOIN Contact c ON c.contact_id = w.contact_id WHERE w.deptor_id = @p0 AND w.fired", Nothing, info.Debtor.Id).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)))
        Assert.Equal({chosen.Trim()}, fired)
    End Sub

End Class
