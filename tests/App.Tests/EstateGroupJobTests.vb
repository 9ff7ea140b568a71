Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The estate's groups over the seed's system groups (the group properties dialog, the item card)
' and the external-management plan's refinancing rate, through the program's own forms.
Public Class EstateGroupJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _view As New GALRIRIX.Common.UI.Base.BaseView()
    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, _procedureId, "Процедура " & _procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Петров', 'Иван', 'Ильич', TRUE)", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Механика', 0)", Nothing, _deptorId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, procedure_start, closed) VALUES (@p0, @p1, @p2, @p3, @p4, FALSE)", Nothing, _manProcId, _managerId, _deptorId, _procedureId, #1/1/2024#)
        Dim state As New GartaroState(_view)
        _view.State = state
        GartaroState.Manager_ID = _managerId
        state.ProcedureID = _procedureId
        state.DebtorID = _deptorId
    End Sub

    ' Runs the work while a timer acts once on each window it opens (a modal dialog, and the one
    ' that dialog opens); what went wrong in a window is thrown after the work.
    Friend Shared Sub Acting(ByVal work As System.Action, ByVal act As Action(Of Form))
        Dim handled As New HashSet(Of Form), fault As Exception = Nothing
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(w) w.Visible AndAlso Not handled.Contains(w)).ToList()
                                           handled.Add(f)
                                           Try
                                               act(f)
                                           Catch ex As Exception
                                               fault = ex
                                               f.Close()
                                           End Try
                                       Next
                                   End Sub
            timer.Start()
            work()
        End Using
        If fault IsNot Nothing Then Throw New Exception("A window failed", fault)
    End Sub

    ' A group of the manager's own, made as the lookups' "Группы имущества" make it (LookupsForm's
    ' AddLookup), is put in the group properties dialog under the system group of fixed assets, which
    ' the dialog offers for the non-current assets, and stored as the estate's "– свойства группы"
    ' stores it (ItemController.EditCustomGroupManager; the controller is the main window's, which
    ' holds WPF).
    <Fact>
    Public Sub CustomGroupIsPutUnderASystemGroup()
        Dim name = "Станки " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim groups As New ItemGroupDS()
        Dim row = ItemGroupBO.NewItemGroupRow(groups)
        groups.ItemGroup.AddItemGroupRow(row)
        row.name = name
        row.is_personal_property_group = True
        row.group_type = 0
        row.iscustom = True
        row.kind = 0
        row.showall = False
        ItemGroupBO.Create(groups)

        ' The lookups' groups are everyone's: the group is deleted again, so that the 1C import's
        ' dialog offers the system group alone.
        Try
            groups = ItemGroupBO.GetById(row.group_id)
            Dim offered As String() = Nothing
            Using dialog As New ItemGroupPropertiesForm(_manProcId)
                dialog.LoadGroup(groups.ItemGroup(0))
                Acting(Sub() Assert.Equal(DialogResult.OK, dialog.ShowDialog()),
                       Sub(f)
                           Dim kind = LookupImportJobTests.Find(Of ComboBox)(f, "ComboBoxTypeAssert")
                           kind.SelectedItem = kind.Items.Cast(Of Object)().Single(Function(k) k.ToString() = "Внеоборотные активы")
                           Dim parents = LookupImportJobTests.Find(Of ComboBox)(f, "ComboBoxAssetGroup")
                           offered = parents.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("name"))).ToArray()
                           parents.SelectedIndex = Array.IndexOf(offered, "Основные средства")
                           LookupImportJobTests.Find(Of Button)(f, "btnOk").PerformClick()
                           f.Close()
                       End Sub)
                groups.ItemGroup(0).name = dialog.GroupName
                groups.ItemGroup(0).parent_group_id = dialog.ParentGroup.group_id
                groups.ItemGroup(0).group_type = dialog.ParentGroup.group_type
                groups.ItemGroup(0).kind = CInt(dialog.Kind)
            End Using
            ItemGroupBO.Update(groups)

            Assert.Equal({"Основные средства", "Объекты имущества"}, offered)
            Dim group = ItemGroupBO.GetById(row.group_id).ItemGroup.Single()
            Assert.Equal({CObj(name), DBCommon.GetGuid(DBCommon.SystemItemGroups.matAssets), 0, CInt(DBCommon.AssetsType.InOper)},
                         {group.name, group.parent_group_id, group.group_type, group.kind})
        Finally
            ItemGroupBO.Delete(row.group_id)
        End Try
    End Sub

    ' Cash entered in the seed's group of cash desk and accounts is entered as a sum (the card's
    ' money panel, "Денежные средства в кассе") and stored as one, not as an object with prices.
    <Fact>
    Public Sub CashIsStoredAsMoney()
        Using card As New ItemEditForm(Guid.Empty, Guid.Empty, _manProcId)
            ProcedureJobTests.ClosingWindows(Sub() card.Show())
            Dim groups = LookupImportJobTests.Find(Of ComboBox)(card, "comboGroups")
            groups.SelectedIndex = groups.Items.IndexOf("Денежные средства в кассе и на счетах")
            Assert.True(LookupImportJobTests.Find(Of Panel)(card, "pnlMoney").Visible)
            LookupImportJobTests.Find(Of ComboBox)(card, "comboType6Types").SelectedIndex = 0
            LookupImportJobTests.Find(Of TextBox)(card, "txtName").Text = "Касса"
            LookupImportJobTests.Find(Of TextBox)(card, "txtSum").Text = "25000"
            Dim ok = LookupImportJobTests.Find(Of Button)(card, "btnOk")
            Assert.True(ok.Enabled)
            ok.PerformClick()
            Assert.Equal(DialogResult.OK, card.DialogResult)
        End Using
        Dim item = ItemListBO.GetList(_manProcId).ItemList.Single()
        Assert.Equal({CObj(DBCommon.GetGuid(DBCommon.SystemItemGroups.ItemCash)), 25000.0, 0}, {item.group_id, item.item_sum, item.type6})
    End Sub

    ' A new analysis with a refinancing rate of 7,5 % typed in its dialog (the section's "Новый
    ' анализ", FinanalizDialog) gives the external-management plan (VUPLAN, VUGenerator as
    ' DocumentGenerationForm makes it for the procedure's latest analysis) that rate, and the
    ' dialog shows it again as typed.
    <Fact>
    Public Sub PlanPrintsTheRateTyped()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture, uiCulture = Threading.Thread.CurrentThread.CurrentUICulture
        Settings.Instance.InitCulture()
        Try
            Using dialog As New MailIn.FinanalizDialog(Guid.Empty, _manProcId, Guid.Empty)
                dialog.Show()
                LookupImportJobTests.Find(Of TextBox)(dialog, "txtRate").Text = "7.5"
                LookupImportJobTests.Find(Of Button)(dialog, "btnOk").PerformClick()
            End Using
            Dim analysis = FinanalizBO.GetList(_manProcId).Finanaliz.Single()
            Using dialog As New MailIn.FinanalizDialog(analysis.finanaliz_id, _manProcId, Guid.Empty)
                Assert.Equal("7,5", LookupImportJobTests.Find(Of TextBox)(dialog, "txtRate").Text)
            End Using

            Dim generator As New GALRIRIX.GARTARO.Reports.VUGenerator(_manProcId, _managerId, _procedureId, _deptorId, Guid.Empty)
            generator.PrepareParameters(Settings.VUPLAN)
            Dim parameters As New InternalDS()
            parameters.Merge(generator.Params)
            Dim archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(Guid.Empty, Settings.VUPLAN, generator, Date.Today, parameters.Props, False, Guid.Empty, "", False, "")
            Dim html = Text.Encoding.UTF8.GetString(ZippedData.Extract(DocumentArchiveBO.GetByID(archiveId).DocumentArchive.Single().document))
            Assert.Contains("Ставка рефинансирования: 7,5%", html)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            Threading.Thread.CurrentThread.CurrentUICulture = uiCulture
        End Try
    End Sub

    ' The citizen's financial analysis report (FinancialAnalysisReporter, as the report menu starts
    ' it behind its progress form) for a procedure with no court recorded, and a claim whose history
    ' line came from a creditors' table with its entry date and no repayment date (ImportCreditor):
    ' its data are gathered on the report's own thread, and it goes on to open the report's page.
    <Fact>
    Public Sub AnalysisReportOfAProcedureWithoutCourtGathersItsData()
        Dim claimId = RegistryJobTests.RegisterClaim(_manProcId, "ООО Поставщик", 3, 0, 900D)
        Dim history As New CreditorRegistryDS()
        Dim line = CreditorClaimHistoryBO.NewCreditorClaimHistoryRow(history)
        line.claim_id = claimId
        line.number_line = 1
        DBCommon.SetDbValue(line, "sum_paid", "100", DBCommon.DBTypeEnum.DecimalType)
        DBCommon.SetDbValue(line, "date_paid", "", DBCommon.DBTypeEnum.DateType)
        DBCommon.SetDbValue(line, "date_in", "10.01.2024", DBCommon.DBTypeEnum.DateType)
        history.CreditorClaimHistory.AddCreditorClaimHistoryRow(line)
        CreditorClaimHistoryBO.Create(history)
        Dim context = Threading.SynchronizationContext.Current
        Dim window As New WindowSteps()
        Threading.SynchronizationContext.SetSynchronizationContext(window)
        ' Else Mono puts its own context in place of this one as the reporter makes its browser.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Try
            Dim reporter As New FinancialAnalysisReporter(_manProcId, _managerId, _deptorId, True, String.Empty)
            reporter.StartGeneration()
            Dim until = Date.Now.AddSeconds(60)
            While reporter.ProcArgs.State = GALRIRIX.Common.Sys.State.Running AndAlso window.Steps.IsEmpty AndAlso Date.Now < until
                Threading.Thread.Sleep(50)
            End While
            Assert.Null(reporter.ThreadException)
            Assert.Equal({CObj(GALRIRIX.Common.Sys.State.Running), "Открываю документ", 1}, {CObj(reporter.ProcArgs.State), reporter.ProcArgs.Message, window.Steps.Count})
        Finally
            WindowsFormsSynchronizationContext.AutoInstall = True
            Threading.SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Sub

    ' The citizen's analysis report gathers a man's name (sex 1, as the debtor's card stores a man) in
    ' the genitive as a man's.
    <Fact>
    Public Sub AnalysisReportDeclinesAMansName()
        Dim deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, last_name, first_name, middle_name, sex) VALUES (@p0, 'Иванов Иван Сергеевич', 'Иванов', 'Иван', 'Сергеевич', 1)", Nothing, deptorId)
        Dim debtor = CType(New FinancialAnalysisReporter(_manProcId, _managerId, deptorId, False, String.Empty).CollectReportData()("debtorObj"), GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.DebtorModel)
        Assert.Equal({"Иванова", "Ивана", "Сергеевича"}, {debtor.PadezhLastName, debtor.PadezhFirstName, debtor.PadezhMiddleName})
    End Sub

    ' The window thread the report menu starts the reporter on: the steps the reporter hands back to
    ' it (the browser's) are kept, not run (Mono's own context would run them whenever the thread that
    ' made that context next handles its messages, in a later test).
    Private Class WindowSteps
        Inherits Threading.SynchronizationContext

        Public ReadOnly Steps As New Concurrent.ConcurrentQueue(Of Threading.SendOrPostCallback)

        Public Overrides Sub Post(ByVal d As Threading.SendOrPostCallback, ByVal state As Object)
            Steps.Enqueue(d)
        End Sub
    End Class

    ' The financial analysis exported for Word (HtmlReportExporter, as FinancialAnalysisReporter
    ' calls it): the file list in the report's folder leads back to the report's page, which the
    ' reporter writes next to that folder.
    <Fact>
    Public Sub AnalysisFileListLeadsToTheReport()
        Dim exporter As New HtmlReportExporter
        exporter.ExportReport("", New List(Of GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc.DiagramImage)(), "<html><style></style><body>Анализ</body></html>")
        Dim fileList = IO.File.ReadAllText(IO.Path.Combine(exporter.FilesDirectory, "filelist.xml"))
        Dim mainFile = Text.RegularExpressions.Regex.Match(fileList, "<o:MainFile HRef=""\.\./([^""]*)""/>").Groups(1).Value
        Assert.Equal(exporter.ReportName & ".html", mainFile)
    End Sub

    ' The real-estate object form (an incoming letter's "недвижимость" opens it) for a citizen's
    ' procedure: a building entered with no appointment (the form doesn't ask for one) is saved with
    ' "Сохранить и добавить ещё" as an item of the citizen's property.
    <Fact>
    Public Sub CitizensBuildingWithoutAppointmentIsSaved()
        Dim procedureId = Guid.NewGuid(), deptorId = Guid.NewGuid(), manProcId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, parent_id, name, custom) VALUES (@p0, @p1, @p2, TRUE)", Nothing, procedureId, DBCommon.GetGuid(DBCommon.ManagerProcedureType.RI), "Реализация " & procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'Иванов Иван Иванович', 1)", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed) VALUES (@p0, @p1, @p2, @p3, FALSE)", Nothing, manProcId, _managerId, deptorId, procedureId)
        Using form As New RealEstateObjectForm(manProcId)
            form.Show()
            form.comboNameObject.SelectedIndex = 1
            form.txtAddress.Text = "г. Тверь, ул. Мира, 1"
            form.btnToNext.PerformClick()
        End Using
        Dim items = ItemListBO.GetList(manProcId).ItemList
        Assert.Equal(1, items.Count)
        Assert.True(items(0).is_personal)
    End Sub

    ' The same form for a company: the description typed by hand for one object, then a second
    ' object entered after "Сохранить и добавить ещё" gets the description built from its fields.
    <Fact>
    Public Sub NextObjectGetsItsOwnDescription()
        Using form As New RealEstateObjectForm(_manProcId)
            form.Show()
            form.comboNameObject.SelectedIndex = 0
            form.txtKadastrNumber.Text = "69:40:0100101:1"
            GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.txtNameNewObject, {New KeyEventArgs(Keys.A)})
            form.txtNameNewObject.Text = "Участок у реки"
            form.btnToNext.PerformClick()
            form.comboNameObject.SelectedIndex = 0
            form.txtKadastrNumber.Text = "69:40:0100101:2"
            form.btnToNext.PerformClick()
        End Using
        Dim names = ItemListBO.GetList(_manProcId).ItemList.OrderBy(Function(i) i.item_number).Select(Function(i) i.name).ToList()
        Assert.Equal(2, names.Count)
        Assert.Equal("Участок у реки", names(0))
        Assert.Contains("69:40:0100101:2", names(1))
    End Sub

End Class
