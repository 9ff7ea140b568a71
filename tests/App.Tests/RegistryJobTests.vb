Imports System.Reflection
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Model.Assembly

' The claims registry's and the creditors' meetings' jobs through the sections' controllers, made
' as the main window makes them (on its state): the registration of a claim, the registry's
' print, the premises' claims moved into the registry, their archive, a meeting's kind.
Public Class RegistryJobTests
    Implements IClassFixture(Of DatabaseFixture)
    Implements IDisposable

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private _state As GartaroState

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Петров', 'Иван', 'Ильич', TRUE)", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, 'Конкурсное производство')", Nothing, _procedureId)
        If GAppContext.Instance.MainForm Is Nothing Then GAppContext.Instance.MainForm = New Form()
    End Sub

    ' The controller joined last leaves the program's shared state as it found it.
    Public Sub Dispose() Implements IDisposable.Dispose
        Unjoined()
    End Sub

    ' The main window as the section controllers see it: its state holds the procedure chosen.
    Friend Class MainView
        Implements GALRIRIX.Common.UI.Base.IView
        Public Property Controller As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
        Public Property State As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
    End Class

    ' The section's controller joined to the main window as MainMenuController's constructor joins
    ' it (its view, and the shared instance the sections' states read). The constructor itself can't
    ' run here: SectionNavigator tests the view for MainForm2, whose WPF fields Mono can't load.
    Friend Shared Function Joined(Of T As GALRIRIX.GARTARO.UIBase.GARTAROBaseController)(ByVal view As MainView) As T
        Dim controller = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
        Dim baseType = GetType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController)
        baseType.GetConstructor({GetType(GALRIRIX.Common.UI.Base.IView)}).Invoke(controller, {view})
        baseType.GetField("m_Inst", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, controller)
        Return controller
    End Function

    ' The main window's controller and manager left as the program found them, when a test that
    ' joined a controller ends.
    Friend Shared Sub Unjoined()
        GetType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController).GetField("m_Inst", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        GartaroState.Manager_ID = Guid.Empty
    End Sub

    ' A procedure of a new debtor (a builder or not), in its court, chosen in the main window.
    Private Function ChooseProcedure(ByVal builder As Boolean) As MainView
        Dim deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex, category) VALUES (@p0, @p1, 0, @p2)", Nothing, deptorId, "ООО Должник", If(builder, DeptorBO.BuilderCategory, ""))
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, contact_id, closed) VALUES (@p0, @p1, @p2, @p3, @p4, FALSE)", Nothing,
                           Guid.NewGuid(), _managerId, deptorId, _procedureId, LookupImportJobTests.NewContact("Арбитражный суд Тверской области", DBCommon.ContactType.Legal))
        Dim view As New MainView()
        _state = New GartaroState(view) With {.ProcedureID = _procedureId, .DebtorID = deptorId}
        GartaroState.Manager_ID = _managerId
        Return view
    End Function

    ' A claim as the claim card saves it: the creditor (his name as the card keeps it, short and as
    ' the last name that the lookups show), his line in the queue and part (and building), then
    ' the claim, which the card gives no procedure or building of its own.
    Friend Shared Function RegisterClaim(ByVal manProcId As Guid, ByVal creditor As String, ByVal queue As Byte, ByVal part As Byte, ByVal sum As Decimal, Optional ByVal buildingId As Guid = Nothing) As Guid
        Dim contacts As New ContactDS()
        Dim contact = ContactBO.NewContactRow(contacts)
        contact.shortname = creditor
        contact.lastname = creditor
        contacts.Contact.AddContactRow(contact)
        Dim contactId = ContactBO.Create(contacts)
        Dim ds As New CreditorRegistryDS()
        Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        line.manproc_id = manProcId
        line.contact_id = contactId
        line.queue = queue
        line.part = part
        line.creditor_no = CreditorRegistryBO.GetNextCreditorNumber(manProcId, contactId, Nothing)
        line.number_line = CreditorRegistryBO.GetNextNumberLine(manProcId, queue, part)
        If buildingId <> Guid.Empty Then line.building_id = buildingId
        ds.CreditorRegistry.AddCreditorRegistryRow(line)
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = line.registry_id
        claim.claim_no = CreditorClaimBO.GetNextNumber(manProcId, Guid.Empty, queue)
        claim.number_line = CreditorClaimBO.GetNextNumberLine(manProcId, queue, part, Guid.Empty)
        claim.claim_sum = sum
        claim.claim = "Договор поставки"
        claim.include = True
        claim.date_in = New Date(2024, 1, 10)
        If buildingId <> Guid.Empty Then claim.building_info = "Квартира 12"
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        CreditorClaimBO.Create(ds, "", Nothing)
        Return claim.claim_id
    End Function

    ' "Зарегистрировать требование" opens the queue choice of the debtor: a builder's has the fourth
    ' queue, and its third queue is 10; an ordinary debtor's has none.
    <Fact>
    Public Sub NewClaimOffersTheDebtorsQueues()
        For Each builder In {False, True}
            Dim controller = Joined(Of RegistryClaimController)(ChooseProcedure(builder))
            Dim dialogs As New List(Of String)
            ProcedureJobTests.ClosingWindows(Sub() controller.DoCommand("NewClaim"),
                                             Sub(f)
                                                 Dim dialog = TryCast(f, ClaimRegistrationForm)
                                                 dialogs.Add(If(dialog Is Nothing, f.Text, dialog.linkQ4P1.Visible.ToString()))
                                             End Sub)
            Assert.Equal({builder.ToString()}, dialogs)
        Next
    End Sub

    ' The registry's print (the creditors' list): the document of the registry, kept in the
    ' procedure's documents, lists each queue's creditors and claims; a builder's queue 10 is its
    ' third queue and its queue 3 the fourth.
    <Fact>
    Public Sub RegistryIsPrintedWithItsClaims()
        Dim view = ChooseProcedure(False)
        RegisterClaim(_state.ManProcId, "ООО Первый", 1, 0, 600D)
        RegisterClaim(_state.ManProcId, "ООО Третий", 3, 2, 800D)
        Dim content = Print(view)
        Assert.Contains("<h2>Первая очередь</h2>", content)
        Assert.Contains("<h2>Третья очередь. Требования, не обеспеченные залогом</h2>", content)
        Assert.Contains("ООО Первый", content)
        Assert.Contains("ООО Третий", content)
        Assert.Contains("Договор поставки", content)

        view = ChooseProcedure(True)
        RegisterClaim(_state.ManProcId, "ООО Дольщик", 10, 2, 1200D)
        RegisterClaim(_state.ManProcId, "ООО Подрядчик", 3, 2, 300D)
        content = Print(view)
        Assert.Contains("<h2>Третья очередь. Требования, не обеспеченные залогом</h2>", content)
        Assert.Contains("<h2>Четвёртая очередь. Требования, не обеспеченные залогом</h2>", content)
        Assert.True(content.IndexOf("ООО Дольщик") < content.IndexOf("Четвёртая очередь"))
        Assert.True(content.IndexOf("ООО Подрядчик") > content.IndexOf("Четвёртая очередь"))
    End Sub

    Friend Shared Function Print(ByVal view As MainView) As String
        Dim controller = Joined(Of RegistryCreditorController)(view)
        Dim windows As New List(Of String)
        ProcedureJobTests.ClosingWindows(Sub() controller.DoCommand("Print"), Sub(f) windows.Add(f.Text))
        Dim archived = DataAccess.Fill(New DataTable(), "SELECT document FROM DocumentArchive WHERE manproc_id = @p0 AND document_id = @p1", Nothing,
                                       CType(view.State, GartaroState).ManProcId, GALRIRIX.GARTARO.Reports.RegistryGenerator.RegistryDocumentID).Rows.Cast(Of DataRow)().ToList()
        Assert.True(archived.Count = 1, String.Join("; ", windows))
        Return Net.WebUtility.HtmlDecode(Text.Encoding.UTF8.GetString(ZippedData.Extract(CType(archived(0)("document"), Byte()))))
    End Function

    ' "Перенести требование в реестр требований кредиторов" on the claim for premises chosen in the
    ' list (the grid can't be built here: its search panel is WPF): the claim becomes a claim of the
    ' queue and part picked in the queue choice (a builder's third queue is 10), with its sum and
    ' text, on the creditor's line there; its line in the premises' registry is marked as moved.
    <Fact>
    Public Sub BuildingClaimIsMovedIntoTheRegistry()
        Dim view = ChooseProcedure(True)
        Dim buildingId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Building (building_id, manproc_id, name) VALUES (@p0, @p1, 'Дом 1')", Nothing, buildingId, _state.ManProcId)
        Dim claimId = RegisterClaim(_state.ManProcId, "Иванов И. И.", 100, 0, 1500D, buildingId)
        Dim controller = Joined(Of RegistryClaimBuildingsController)(view)
        Dim registryId = CreditorClaimBO.GetById(claimId).CreditorClaim(0).registry_id

        ProcedureJobTests.ClosingWindows(Sub() controller.MoveClaim(claimId), Sub(f) If TypeOf f Is ClaimRegistrationForm Then ClaimJobTests.Click(CType(f, ClaimRegistrationForm).linkQ3P2))

        Dim moved = CreditorClaimBO.GetList(_state.ManProcId, 10, 2).CreditorClaim.Single()
        Assert.Equal(1500D, moved.claim_sum)
        Assert.True(moved.Isbuilding_idNull())
        Assert.Equal("Договор поставки", moved.claim)
        Assert.Equal("Иванов И. И.", moved._name)
        Dim line = CreditorRegistryBO.GetById(registryId).CreditorRegistry.Single()
        Assert.True(line.is_moved)
        Assert.Equal("Требование перенесено в реестр требований кредиторов: 3-я очередь. Требования, не обеспеченные залогом", line.move_note)
    End Sub

    ' The premises' registry (its lists by claim and by creditor) shows the archived versions only
    ' while "Показывать архивные записи" is on.
    <Fact>
    Public Sub BuildingRegistryShowsTheArchiveWhenAsked()
        Dim view = ChooseProcedure(True)
        Dim buildingId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Building (building_id, manproc_id, name) VALUES (@p0, @p1, 'Дом 2')", Nothing, buildingId, _state.ManProcId)
        Dim current = RegisterClaim(_state.ManProcId, "Петрова А. А.", 100, 0, 900D, buildingId)
        Dim archived = RegisterClaim(_state.ManProcId, "Сидоров В. В.", 100, 0, 700D, buildingId)
        DataAccess.Execute("UPDATE CreditorClaim SET is_archive = TRUE WHERE claim_id = @p0", Nothing, archived)
        DataAccess.Execute("UPDATE CreditorRegistry SET is_archive = TRUE WHERE registry_id = (SELECT registry_id FROM CreditorClaim WHERE claim_id = @p0)", Nothing, archived)
        Dim controller = Joined(Of RegistryClaimBuildingsController)(view)
        Dim claims As New RegistryClaimBuildingsState(New MainView())
        Dim creditors As New RegistryCreditorBuildingsState(New MainView())
        Dim shown = Function() claims.DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().Select(Function(c) c.claim_id).OrderBy(Function(id) id <> current).ToList()
        Try
            controller.DoCommand("HideArch")
            Assert.Equal({current}, shown())
            Assert.Equal({"Петрова А. А."}, creditors.DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorRegistryRow)().Select(Function(r) r._name))
            ' Its refresh of the main window's grid section shows an error here (that section holds WPF).
            ProcedureJobTests.ClosingWindows(Sub() controller.DoCommand("ShowArch"))
            Assert.Equal({current, archived}, shown())
            Assert.Equal(2, creditors.DataSource.Rows.Count)
        Finally
            Settings.Instance.ARegistryBShowArch = False
        End Try
    End Sub

    ' The meeting page saves its meeting through the section's controller: the kind the page
    ' writes ("видСобрания") makes an absentee meeting; a creditors' meeting is stored as type 0,
    ' the number 013's update steps select them by.
    <Fact>
    Public Sub MeetingIsSavedWithItsKind()
        Dim view = ChooseProcedure(False)
        Dim id = Guid.NewGuid()
        Dim page = Function(kind As String) "{""idСобрания"":""" & id.ToString() & """,""видСобрания"":""" & kind & """,""датаСобрания"":""2025-03-10T10:00:00""," &
                   """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                   """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                   """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false},""адресСобрания"":{""полныйАдрес"":""г. Тверь, ул. Мира, 1""}}"
        Dim meeting As New AssemblyAdapter With {.ManProcId = _state.ManProcId, .Type = AssemblyType.CreditorAssembly, .Json = page("очное")}
        meeting.CreateToDB()
        ManagerProcedureBO.SetCurrentAssemblyIdByType(_managerId, _procedureId, _state.DebtorID, id, AssemblyType.CreditorAssembly)
        Dim controller = Joined(Of AssemblyController)(view)
        controller.AssemblyType = AssemblyType.CreditorAssembly
        Dim section As New ArbitratorMenu()
        section.State = New AssemblySource(section)
        _state.ContentView = section
        _state.CurrentSection = "AssemblyCreditorSection"

        controller.GetCurrentAssemblyJson()
        controller.SaveAssemblyJson(page("заочное"))
        Assert.True(New AssemblyAdapter(id).IsAbsentee)
        controller.SaveAssemblyJson(page("очное"))
        Assert.False(New AssemblyAdapter(id).IsAbsentee)
        Assert.Equal(0, CInt(DataAccess.ExecuteScalar("SELECT type FROM Assembly WHERE assembly_id = @p0", Nothing, id)))
    End Sub

    ' "Печать реестра" of the premises' registry (its handler reaches the main window's WPF type under
    ' Mono before its dialog shows: the test goes on from its parameters' dialog): the registry of
    ' claims for the transfer of premises (its form shipped among ReportLib's documents) is written
    ' on the date typed in, with the building, its creditors, claims and payments (each made in the
    ' claim's card), less its footer; the extract for the creditor chosen lists
    ' only his line, claim and payment.
    <Fact>
    Public Sub BuildingRegistryIsPrinted()
        Joined(Of RegistryClaimBuildingsController)(ChooseProcedure(True))
        Using card As New ConstructionObjectForm(_state.ManProcId, Guid.Empty)
            card.Show()
            card.Controls.OfType(Of TextBox)().First().Text = "Дом 3"
            CType(card.AcceptButton, Button).PerformClick()
        End Using
        Dim creditors = {"Дольщиков Д. Д.", "Пайщикова П. П."}
        For Each creditor In creditors
            Dim claimId = RegisterClaim(_state.ManProcId, creditor, 100, 0, 2500D, BuildingBO.GetByManProc(_state.ManProcId).Building.Single().building_id)
            PayInTheCard(claimId, _state.ManProcId, "Платёж " & creditor)
        Next
        Dim content = PrintBuildings(_state.ManProcId)
        For Each expected In {"Реестр требований о передаче жилых помещений", "15 марта 2025 г.", "Дом 3", "Платёж Дольщиков Д. Д.", "Платёж Пайщикова П. П.", "Реестродержатель: Петров Иван Ильич"}.Concat(creditors)
            Assert.Contains(expected, content)
        Next
        Assert.DoesNotContain("<table><tr><td>Реестр требований", content)
        Dim extract = PrintBuildings(_state.ManProcId, creditors(1))
        For Each expected In {"Выписка из реестра требований о передаче жилых помещений для кредитора Пайщикова П. П.", "Платёж Пайщикова П. П."}
            Assert.Contains(expected, extract)
        Next
        Assert.DoesNotContain(creditors(0), extract)
        Assert.Equal({2, 1}, {content, extract}.Select(Function(c) Text.RegularExpressions.Regex.Matches(c, "Квартира 12").Count))
    End Sub

    ' The claim's card opened as the premises' list opens it; on its «Погашение» tab «Добавить запись о
    ' погашении» pressed, the repayment typed into its dialog and stored with OK: the tab lists it, and
    ' so does a new card on the claim, where a double-click on its row opens it for editing.
    Friend Shared Sub PayInTheCard(ByVal claimId As Guid, ByVal manProcId As Guid, ByVal note As String)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = Guid.NewGuid()}
        LookupFiltersSetup.Init()
        CardJobTests.AsLoggedIn(Sub()
                                    For Each edit In {False, True}
                                        Using card As New CreditorClaimForm(claimId, manProcId, False, False)
                                            card.Show()
                                            card.tabMain.SelectedTab = card.tbpHistory
                                            Dim grid = card.ctlHistoryGrid, edited As String = Nothing
                                            Dim rows = Function() Enumerable.Range(0, grid.VisibleRowCount).Select(Function(row) CStr(grid(row, 5))).ToArray()
                                            LookupImportJobTests.WhenShown(Of ClaimHistoryDialog)(
                                                Sub(payment)
                                                    Dim boxes = payment.Controls.OfType(Of TableLayoutPanel)().Single().Controls.OfType(Of TextBoxBase)().ToArray()
                                                    If edit Then edited = boxes(2).Text : payment.Close() : Return
                                                    boxes(0).Text = "01.03.2025" : boxes(1).Text = "1000" : boxes(2).Text = note
                                                    CType(payment.AcceptButton, Button).PerformClick()
                                                End Sub)
                                            If edit Then
                                                Assert.Equal({note}, rows())
                                                Dim cell = grid.GetCellBounds(0, 0)
                                                CardJobTests.DoubleClick(grid, cell.X + 5, cell.Y + 5)
                                                Assert.Equal(note, edited)
                                            Else
                                                GetType(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(card.ctlToolBar, {New ToolBarButtonClickEventArgs(card.btnAdd)})
                                                Assert.Equal({note}, rows())
                                            End If
                                            LookupImportJobTests.CheckDialogFault()
                                        End Using
                                    Next
                                End Sub)
    End Sub

    ' The premises' registry printed as "Печать реестра" prints it: its parameters' dialog, the date
    ' 15.03.2025 typed in, its file storage box cleared and OK pressed (its notice on the creditors'
    ' country closed), the registry written to the temp folder on what the dialog gives; with a
    ' creditor, the extract for him, ticked and chosen with «Выбрать…».
    Friend Shared Function PrintBuildings(ByVal manProcId As Guid, Optional ByVal creditor As String = Nothing) As String
        GALRIRIX.ReportLib.Config.TheInstance.TplDir = Path.Combine(Settings.Instance.AXsltTemplateRoot, "ngeneration")
        GALRIRIX.ReportLib.Config.TheInstance.TmpDir = Settings.Instance.TempFolder
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.LoadDocumentMetainfo()
        Dim file = Path.Combine(Settings.Instance.TempFolder, GALRIRIX.GARTARO.Reports.Documents.RegistryBuildingsFileNameNoExt & "_" & Path.GetRandomFileName() & ".doc")
        Try
            CardJobTests.AsLoggedIn(Sub()
                                        Using dialog As New RegistryBuildingParamsForm(manProcId)
                                            dialog.Show()
                                            dialog.txtDate.Text = "15.03.2025"
                                            dialog.cbCopyToStorage.Checked = False
                                            dialog.cbIsSingleCreditor.Checked = creditor IsNot Nothing
                                            If creditor IsNot Nothing Then CardJobTests.Choose(dialog.linkCreditors, creditor, creditor)
                                            ProcedureJobTests.ClosingWindows(Sub() dialog.btnOk.PerformClick())
                                            Assert.Equal(DialogResult.OK, dialog.DialogResult)
                                            GALRIRIX.GARTARO.Reports.Documents.TheInstance.GenerateRegistryBuilding(New GALRIRIX.GARTARO.Reports.RegistryBuildingsContext(manProcId, dialog.RegistryDate, dialog.IsOldHolder, dialog.OldHolderName, dialog.CreditorID), file)
                                        End Using
                                    End Sub)
        Finally
            GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        End Try
        Return Net.WebUtility.HtmlDecode(IO.File.ReadAllText(file))
    End Function

    ' "Шаблон импорта" of the premises' registry opens the template shipped in the program's Docs
    ' folder (no "missing file" warning); its header and column-number rows are the ones the import
    ' skips, and a row typed under its columns is read into the fields they name.
    <Fact>
    Public Sub BuildingImportTemplateOpens()
        Dim controller = Joined(Of RegistryCreditorBuildingsController)(ChooseProcedure(True))
        Dim warnings As New List(Of String)
        ProcedureJobTests.ClosingWindows(Sub() controller.DoCommand(RegistryBuildingCommands.OpenTemplateCommand), Sub(f) warnings.Add(AdminJobTests.Shown(f)))
        Assert.DoesNotContain(warnings, Function(w) w.Contains("Отсутствует файл"))
        Dim book = New Global.Excel.ApplicationClass().Workbooks.Open(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Docs", "BuildingImportFromClipboard.xls"))
        Dim cells = book.Worksheets(1).UsedRange.Cast(Of Global.Excel.Range)().Select(Function(cell) CStr(cell.Text)).ToList()
        Assert.Equal(78, cells.Count)
        Assert.Null(App.ClipboardParsing.ClipboardImportInfo.Parse(String.Join(vbTab, cells.Take(39)), True))
        Assert.Null(App.ClipboardParsing.ClipboardImportInfo.Parse(String.Join(vbTab, cells.Skip(39)), True))
        Dim typed = cells.Take(39).Select(Function(column) "").ToArray()
        typed(Array.IndexOf(cells.ToArray(), "Кредитор (ФИО)")) = "Дольщиков Д. Д."
        typed(Array.IndexOf(cells.ToArray(), "Наименование объекта строительства")) = "ЖК Заря"
        typed(Array.IndexOf(cells.ToArray(), "Номер дома")) = "5"
        typed(Array.IndexOf(cells.ToArray(), "Сумма требования")) = "1500"
        typed(0) = "1"
        Dim row = App.ClipboardParsing.ClipboardImportInfo.Parse(String.Join(vbTab, typed), True)
        Assert.Equal({"Дольщиков Д. Д.", "ЖК Заря № 5", "1500"}, {row.CreditorName, row.BuildingName, row.ClaimSum.ToString()})
    End Sub

    ' A premises' row whose creditor number cell holds text is read like the others and only
    ' flagged as wrong (as an unreadable date flags it), so the import goes on with the next rows.
    <Fact>
    Public Sub BuildingRowWithATextCreditorNumberIsReadAndFlagged()
        Dim cells = Enumerable.Repeat("", 39).ToArray()
        cells(0) = "1" : cells(2) = "б/н" : cells(3) = "Дольщиков Д. Д." : cells(23) = "1500"
        Dim row = App.ClipboardParsing.ClipboardImportInfo.Parse(String.Join(vbTab, cells), True)
        Assert.True(row.HasError)
        Assert.Equal({"Дольщиков Д. Д.", "1500"}, {row.CreditorName, row.ClaimSum.ToString()})
    End Sub

End Class
