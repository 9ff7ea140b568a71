Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup

' The inventory import with a rejected row, a contact made on the contacts lookup's first page, and
' the deals page's bridge.
Public Class ImportContactDealsJobTests
    Implements IClassFixture(Of DatabaseFixture)
    Implements IDisposable

    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub New(ByVal fixture As DatabaseFixture)
        LookupFiltersSetup.Init()
    End Sub

    ' The controller a test joined leaves the program's shared state as it found it.
    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryJobTests.Unjoined()
    End Sub

    ' The inventory import (MainMenuController.ImportInventoryData: FormImportKM, then ImportController)
    ' of an inventory of materials (form 0317004) with two good rows and one without a name: the two
    ' are filed under the group chosen, the bad row is named in the import's log.
    <Fact>
    Public Sub InventoryImportKeepsTheGoodRowsAndMarksTheBadOne()
        Dim file = Path.Combine(Path.GetTempPath(), "inventory-" & _mark & ".xls")
        Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook()
        Dim sheet = book.CreateSheet("Лист1")
        For Each cell In {(0, 0, "ООО Склад " & _mark), (5, 12, "0317004"), (10, 0, "1"), (10, 1, "2"), (10, 5, "6"), (10, 12, "13"),
                          (11, 0, "1"), (11, 2, "Гвозди " & _mark), (11, 12, "100"), (12, 0, "2"), (12, 12, "50"),
                          (13, 0, "3"), (13, 2, "Доски " & _mark), (13, 12, "200")}
            Dim row = If(sheet.GetRow(cell.Item1), sheet.CreateRow(cell.Item1))
            row.CreateCell(cell.Item2).SetCellValue(cell.Item3)
        Next
        Using stream = IO.File.Create(file)
            book.Write(stream)
        End Using
        Dim manProcId = Guid.NewGuid()

        Using dialog As New FormImportKM(manProcId)
            dialog.Show()
            Dim fields = dialog.Controls(0).Controls.Cast(Of Control)().ToList()
            fields.OfType(Of TextBox)().Single().Text = file
            fields.OfType(Of ComboBox)().First().SelectedItem = "Материалы"
            fields.OfType(Of Button)().Single(Function(b) b.Text = "Импортировать").PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
            Dim controller As New ImportController(manProcId)
            controller.StartImportAndJoin(dialog.SelectFileName, dialog.TypeKmForImport, dialog.SelectItemAssistantGroup)

            Assert.Contains("строки № 13 лист 'Лист1', в Excel файле, не заполнено обязательное поле 'Наименование'", IO.File.ReadAllText(controller.LogFileName))
            Dim imported = ItemListBO.GetByGroup(manProcId, dialog.SelectItemAssistantGroup.group_id).ItemList
            Assert.Equal({"Гвозди " & _mark, "Доски " & _mark}, imported.Select(Function(i) i.name).OrderBy(Function(n) n).ToArray())
        End Using
    End Sub

    ' A company made on the contacts lookup's first page ("Все контрагенты", its "Создать"): stored
    ' with a kind of the card index, it is listed on that kind's page.
    <Fact>
    Public Sub CompanyMadeOnAllContactsHasAKind()
        Dim name = "ООО Контрагент " & _mark
        LookupImportJobTests.WhenShown(Of CreditorContactDialog)(
            Sub(card)
                card.Controls(0).Controls.OfType(Of TextBox)().First().Text = name
                CType(card.AcceptButton, Button).PerformClick()
            End Sub)
        Using form As New FormLookup(New LookupSettings("Выбор контрагента", New LookupFilter() {LFilters.Contacts}, TypeLookup.SingleSelect))
            form.Show()
            LookupImportJobTests.WaitUntil(Function() form.MyController.IsFoundInDb)
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(LookupImportJobTests.Find(Of LinkLabel)(form, "lnkCreate"), {EventArgs.Empty})
            LookupImportJobTests.WaitUntil(Function() form.GetTextInGrid().Contains(name))
        End Using
        LookupImportJobTests.CheckDialogFault()

        Dim typeId = DataAccess.ExecuteScalar("SELECT type_id FROM Contact WHERE lastname = @p0", Nothing, name)
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ContactType WHERE type_id = @p0", Nothing, typeId)))
        Assert.Contains(name, LFilters.ContactsCompany.LoadData().Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("lastname"))))
    End Sub

    ' The deals page ("Анализ сделок", DealsForm): every bridge call of the page names a public
    ' member of the bridge DealsForm hands it, and the deals the page saves on closing
    ' (SaveJsonToDataBase) are what it reads at its next load, twice.
    <Fact>
    Public Sub DealsPageCallsItsBridgeAndItsDealsReadBack()
        Dim managerId = Guid.NewGuid(), userId = Guid.NewGuid(), procedureId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Сделкин', 'Олег', 'Ильич', TRUE)", Nothing, managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, userId, "deals-" & _mark, managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, procedureId, "Конкурсное производство " & _mark)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = userId}
        Dim info = CardJobTests.RegisterTyped(managerId, userId, procedureId, "ООО Сделки " & _mark, "", "Арбитражный суд " & _mark)
        Dim view As New RegistryJobTests.MainView()
        Dim state As New GartaroState(view) With {.ProcedureID = procedureId, .DebtorID = info.Debtor.Id}
        GartaroState.Manager_ID = managerId
        RegistryJobTests.Joined(Of MainMenuController)(view)

        Dim page = IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", "Deals", "index.html"))
        Dim called = Regex.Matches(page, "window\.external\.(\w+)|formPage\(""(\w+)""|\[""(\w+)""").Cast(Of Match)().
            Select(Function(m) m.Groups.Cast(Of Group)().Skip(1).First(Function(g) g.Success).Value).ToList()
        Assert.Contains("SaveReportToDb", called)
        Assert.Empty(called.Except(GetType(DealsScriptBridge).GetMethods().Select(Function(m) m.Name)))

        Dim one = "{""Сделки"":[{""Контрагент"":{""Наименование"":""ООО Покупатель""},""Договор"":{""Номер"":""7"",""Сумма"":""150000""}}]}"
        Dim two = one.Replace("]}", ",{""Контрагент"":{""Наименование"":""ИП Петров""},""Договор"":{""Номер"":""8""}}]}")
        Using form As New DealsForm()
            Dim bridge = CType(form.Controls.OfType(Of WebBrowser)().Single().ObjectForScripting, DealsScriptBridge)
            Assert.Equal("{}", bridge.GetContent())
            bridge.SaveReportToDb(one)
            Dim again As New DealsScriptBridge(form)
            Assert.Equal(one, again.GetContent())
            again.SaveReportToDb(two)
            Assert.Equal(two, New DealsScriptBridge(form).GetContent())
        End Using
    End Sub

End Class
