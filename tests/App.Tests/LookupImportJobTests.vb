Imports System.Drawing
Imports System.Threading
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup

' The lookups the forms open on the shared pages the start sets up, the imports from Excel and 1C,
' the contacts' export and the auction file.
Public Class LookupImportJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub New(ByVal fixture As DatabaseFixture)
        CreditorClaims.LookupFiltersSetup.Init()
    End Sub

    Friend Shared Function NewContact(ByVal name As String, ByVal type As DBCommon.ContactType) As Guid
        Dim ds As New ContactDS()
        Dim row = ContactBO.NewContactRow(ds)
        row.type_id = DBCommon.GetGuid(type)
        row.lastname = name
        ds.Contact.AddContactRow(row)
        Return ContactBO.Create(ds)
    End Function

    ''' <summary>Pumps the messages until the condition holds (or 20 seconds pass).</summary>
    Friend Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 20000)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        While Not condition() AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Sub Pump(ByVal milliseconds As Integer)
        WaitUntil(Function() False, milliseconds)
    End Sub

    ''' <summary>What went wrong while acting on a dialog (the dialog is closed then, so the job returns).</summary>
    Private Shared _dialogFault As Exception

    ''' <summary>Once a form of the type (and title, when given) shows (a modal dialog the job opens), acts on it.</summary>
    Friend Shared Sub WhenShown(Of T As Form)(ByVal act As Action(Of T), Optional ByVal title As String = Nothing)
        _dialogFault = Nothing
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (title Is Nothing OrElse f.Text = title))
                                   If form Is Nothing Then Return
                                   timer.Stop()
                                   Try
                                       act(form)
                                   Catch ex As Exception
                                       _dialogFault = ex
                                       form.Close()
                                   End Try
                               End Sub
        timer.Start()
    End Sub

    Friend Shared Sub CheckDialogFault()
        If _dialogFault IsNot Nothing Then Throw New Exception("The dialog failed", _dialogFault)
    End Sub

    Friend Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ' The registry holder's lookup of the procedure's card (ManagerProcedureForm): with no text it
    ' lists every contact once, with text only those that hold it.
    <Fact>
    Public Sub RegistryHolderLookupFindsTheContactOnce()
        Dim name = "Реестродержатель " & _mark
        Dim id = NewContact(name, DBCommon.ContactType.Legal)
        Try
            Using form As New FormLookup(New LookupSettings("Выбор реестродержателя", New LookupFilter() {LFilters.Contacts}, TypeLookup.SingleSelect))
                form.Show()
                WaitUntil(Function() form.MyController.IsFoundInDb)
                Pump(500)
                Assert.Equal(1, form.GetTextInGrid().Count(Function(t) t = name))
                Assert.Equal(ContactBO.GetAll(Nothing).Contact.Count, form.GetTextInGrid().Count())

                form.SetSearchText(_mark)
                WaitUntil(Function() form.GetTextInGrid().Count() = 1)
                Pump(500)
                Assert.Equal({name}, form.GetTextInGrid().ToArray())
                Assert.Equal(id, CType(Assert.Single(form.MyState.ArrRows), ContactDS.ContactRow).contact_id)
            End Using
        Finally
            ContactBO.Delete(id)
        End Try
    End Sub

    ' The companies' page of the contacts lookup as it is drawn: the analytics mark and one wide
    ' column of names, each name in dark text, on the first load and after a search narrows it.
    <Fact>
    Public Sub CompanyLookupDrawsTheNames()
        Dim names = {"ООО Ромашка " & _mark, "АО Василёк " & _mark}
        names.ToList().ForEach(Sub(n) NewContact(n, DBCommon.ContactType.Legal))
        Using form As New FormLookup(New LookupSettings("Выбор контрагента", New LookupFilter() {LFilters.ContactsCompany}, TypeLookup.SingleSelect))
            form.Show()
            WaitUntil(Function() form.GetTextInGrid().Contains(names(0)))
            Dim grid = Find(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)(form, "ContentViewGrid").Grid
            Assert.Equal({"analytics_image", "ContactFullName"}, grid.Columns.Cast(Of Xceed.Grid.Column)().Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).Select(Function(c) c.FieldName))
            AssertNameDrawn(grid, names(0))
            form.SetSearchText("Василёк " & _mark)
            WaitUntil(Function() form.GetTextInGrid().Count() = 1)
            AssertNameDrawn(grid, names(1))
        End Using
    End Sub

    ' The contacts lookup with more contacts than it shows: its scroll bar stands along the grid's
    ' right edge over the whole body, and scrolled to its end it shows the last row whole.
    <Fact>
    Public Sub LongLookupScrollsToTheLastRow()
        Dim ids = Enumerable.Range(1, 17).Select(Function(i) NewContact("Контрагент " & i & " " & _mark, DBCommon.ContactType.Legal)).ToList()
        Try
            Using form As New FormLookup(New LookupSettings("Все контрагенты", New LookupFilter() {LFilters.Contacts}, TypeLookup.SingleSelect))
                form.Show()
                WaitUntil(Function() form.MyController.IsFoundInDb)
                Pump(500)
                Dim grid = Find(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)(form, "ContentViewGrid").Grid
                Dim bar = grid.Controls.OfType(Of VScrollBar)().Single()
                Assert.True(bar.Visible)
                Assert.Equal(New Rectangle(grid.ClientSize.Width - bar.Width, 0, bar.Width, grid.ClientSize.Height), bar.Bounds)
                bar.Value = bar.Maximum - bar.LargeChange + 1
                grid.Refresh()
                Dim last = grid.GetSortedDataRows(True).Cast(Of Xceed.Grid.DataRow)().Last()
                Assert.True(New Rectangle(Point.Empty, grid.ClientSize).Contains(last.ClientRectangle), last.ClientRectangle.ToString() & " " & grid.ClientSize.ToString())
            End Using
        Finally
            ids.ForEach(Sub(id) ContactBO.Delete(id))
        End Try
    End Sub

    ''' <summary>The grid scrolled to the name's row and drawn: the name's cell is wider than half the grid and holds dark text.</summary>
    Private Shared Sub AssertNameDrawn(ByVal grid As Xceed.Grid.GridControl, ByVal name As String)
        Pump(300)
        Dim row = grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Single(Function(r) CStr(r.Cells("ContactFullName").Value) = name)
        grid.FirstVisibleRow = row
        Using shot As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(shot, New Rectangle(Point.Empty, grid.Size))
            Dim cell = row.Cells("ContactFullName")
            Dim b = Rectangle.Intersect(cell.Bounds, New Rectangle(Point.Empty, grid.Size))
            Assert.True(b.Width > grid.Width \ 2, name)
            Assert.True(Enumerable.Range(b.Left, b.Width).Sum(Function(x) Enumerable.Range(b.Top, b.Height).Count(Function(y) shot.GetPixel(x, y).GetBrightness() < 0.3)) > 20, name)
        End Using
    End Sub

    ' The 1C estate import (Km_Import_1c): for fixed assets the dialog offers the system group of
    ' fixed assets, and the chosen 1C group's assets are filed under it.
    <Fact>
    Public Sub EstateFrom1COffersTheSystemGroupAndFilesUnderIt()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        infobase.Tables.Add("Перечисление.ГруппыОС").Columns.Add("Имя")
        infobase.Tables(0).Rows.Add("Здания")
        Dim assets = infobase.Tables.Add("Справочник.ОсновныеСредства")
        assets.Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("ГруппаОС")})
        assets.Rows.Add("000001", "Склад " & _mark, "Перечисление.ГруппыОС:Здания")
        Dim totals = infobase.Tables.Add("БухИтоги")
        totals.Columns.AddRange({New DataColumn("Счет"), New DataColumn("Субконто"), New DataColumn("Дата"), New DataColumn("Сумма")})
        totals.Rows.Add("01.1", "Справочник.ОсновныеСредства:000001", "2024-01-10", "500000")
        infobase.WriteXml(Path.Combine(folder, "infobase.xml"))
        Environment.SetEnvironmentVariable("V1CENTERPRISE_INFOBASE", folder)
        Dim manProcId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, procedure_start, closed) VALUES (@p0, @p1, FALSE)", Nothing, manProcId, #1/1/2024#)

        Dim offered As String() = Nothing
        WhenShown(Of FormMassaImport1C)(
            Sub(dialog)
                Dim kind = Find(Of ComboBox)(dialog, "ComboBoxKmImport")
                kind.SelectedItem = "Основные средства"
                Dim group = Find(Of ComboBox)(dialog, "ComboBoxAssetGroup")
                offered = group.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("name"))).ToArray()
                Find(Of ComboBox)(dialog, "ComboBox1cGroup").SelectedIndex = 0
                Find(Of TextBox)(dialog, "txtDate").Text = "31.01.2024"
                Find(Of Button)(dialog, "btnOk").PerformClick()
            End Sub)
        Dim import As New Km_Import_1c(Nothing, manProcId)
        import.Import()
        CheckDialogFault()

        Assert.Equal({"Основные средства"}, offered)
        Dim row = Assert.Single(ItemListBO.GetByGroup(manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.matAssets)).ItemList)
        Assert.Equal({"Склад " & _mark, "500000"}, {row.name, row.price_balance.ToString()})
    End Sub

    ' The contacts' export (MainMenuController.ExportContacts: a person or an organization for each
    ' contact, here of the test's two) writes a contact entered with no address, and one of no type.
    <Fact>
    Public Sub ContactsExportWritesContactsWithoutAddress()
        Dim name = "Без адреса " & _mark
        Dim id = NewContact(name, DBCommon.ContactType.Legal)
        Dim untyped = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Contact (contact_id, lastname) VALUES (@p0, @p1)", Nothing, untyped, "Без вида " & _mark)
        Try
            Dim home As New ContactExport.Home()
            For Each item In ContactBO.GetAll("lastname LIKE '%" & _mark & "'").Contact
                If item.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                    home.EconomicItems.Add(New ContactExport.Person(item))
                Else
                    home.EconomicItems.Add(New ContactExport.Organization(item))
                End If
            Next
            Dim file = Path.Combine(Path.GetTempPath(), "contacts-" & _mark & ".xml")
            Call New GALRIRIX.Economic.Subjects.ExporterToXMLFile(home, file).Do()
            Dim written = IO.File.ReadAllText(file, System.Text.Encoding.Default)
            Assert.Contains(name, written)
            Assert.Contains("Без вида " & _mark, written)
        Finally
            ContactBO.Delete(id)
            ContactBO.Delete(untyped)
        End Try
    End Sub

    ''' <summary>The rows as the first sheet of an .xls file, and the columns' formats an earlier run of the wizard kept beside it.</summary>
    Private Shared Function XlsWithSettings(ByVal folder As String, ByVal name As String, ByVal rows As String()(), ByVal settings As GALRIRIX.Economic.Import.SettingsBase) As String
        Dim file = Path.Combine(folder, name & ".xls")
        Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook()
        Dim sheet = book.CreateSheet("Лист1")
        For r = 0 To rows.Length - 1
            Dim row = sheet.CreateRow(r)
            For col = 0 To rows(r).Length - 1
                row.CreateCell(col).SetCellValue(rows(r)(col))
            Next
        Next
        Using stream = IO.File.Create(file)
            book.Write(stream)
        End Using
        settings.file_name = file
        settings.type = GALRIRIX.Economic.Import.SourceType.XLS
        settings.Save(Path.Combine(folder, name & ".import.settings.xml"))
        Return file
    End Function

    ''' <summary>
    ''' Runs the import wizard the job opens as the user does: the file kept among the recent
    ''' settings, the columns' formats, all the rows, the end.
    ''' </summary>
    Private Shared Sub DriveWizardWhenShown()
        WhenShown(Of GALRIRIX.Economic.Import.WizardFormBase)(
            Sub(form)
                Dim steps = form.Controls.Find("ucImportWizard", True).OfType(Of GALRIRIX.Common.UI.Dialogs.WizardBase)().Single()
                Dim nextStep = Sub()
                                   steps.m_ButtonNext.PerformClick()
                                   Pump(100)
                               End Sub
                Find(Of ListBox)(form, "lboxStoredSettings").SelectedIndex = 0
                For i = 1 To 5
                    If steps.CurrentStep = GALRIRIX.Economic.Import.StepAssemblyBase.Step.ParseRows Then Exit For
                    nextStep()
                Next
                Find(Of Button)(form, "btnOkAll").PerformClick()
                WaitUntil(Function() steps.m_ButtonNext.Text = "Завершить", 60000)
                nextStep()
            End Sub)
    End Sub

    Private Shared Function CountElsewhere(ByVal sql As String, ByVal ParamArray values() As Object) As Long
        Using other As New Npgsql.NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            other.Open()
            Using command As New Npgsql.NpgsqlCommand(sql, other)
                For i = 0 To values.Length - 1
                    command.Parameters.AddWithValue("p" & i, values(i))
                Next
                Return CLng(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ' The contacts' import from Excel (the import menu's item): each row is committed, so the
    ' contacts are there for another connection.
    <Fact>
    Public Sub ContactsImportedFromExcelAreCommitted()
        Dim folder = Path.Combine(Path.GetTempPath(), "import-" & _mark)
        Directory.CreateDirectory(folder)
        Dim saved As New GALRIRIX.Economic.Subjects.Import.Settings()
        saved.columns.Add(New GALRIRIX.Economic.Subjects.Import.ColumnFormat With {.Name = "A", .ParsersAsString = "T"})
        XlsWithSettings(folder, "контрагенты", {({"Иванов" & _mark & " Иван Иванович"}), ({"Петрова" & _mark & " Анна Сергеевна"})}, saved)
        GALRIRIX.GARTARO.Common.Settings.Instance.AImportSettingsPath = folder

        DriveWizardWhenShown()
        Call New ImportContacts(Nothing).Import(Guid.NewGuid())
        CheckDialogFault()

        Assert.Equal(2L, CountElsewhere("SELECT COUNT(*) FROM Contact WHERE lastname LIKE @p0", "%" & _mark))
        DataAccess.Execute("DELETE FROM Contact WHERE lastname LIKE @p0", Nothing, "%" & _mark)
    End Sub

    ' The estate objects' import from Excel: the objects are committed under the system group of
    ' the estate's objects.
    <Fact>
    Public Sub EstateObjectsImportedFromExcelAreCommitted()
        Dim folder = Path.Combine(Path.GetTempPath(), "import-" & _mark)
        Directory.CreateDirectory(folder)
        Dim saved As New GALRIRIX.Economic.Objects.Import.Massa.Settings()
        saved.first_line = 1
        saved.columns.Add(New GALRIRIX.Economic.Objects.Import.Massa.ColumnFormat With {.Name = "A", .ParsersAsString = "x"})
        saved.columns.Add(New GALRIRIX.Economic.Objects.Import.Massa.ColumnFormat With {.Name = "B", .ParsersAsString = "c"})
        saved.columns.Add(New GALRIRIX.Economic.Objects.Import.Massa.ColumnFormat With {.Name = "C", .ParsersAsString = "s"})
        XlsWithSettings(folder, "имущество", {({"Наименование", "Количество", "Стоимость"}), ({"Автомобиль " & _mark, "1", "150000"}), ({"Станок " & _mark, "3", "42000"})}, saved)
        GALRIRIX.GARTARO.Common.Settings.Instance.AImportSettingsPath = folder
        Dim manProcId = Guid.NewGuid()

        DriveWizardWhenShown()
        Call New ImportObjectsKM(Nothing).Import(manProcId)
        CheckDialogFault()

        Assert.Equal(2L, CountElsewhere("SELECT COUNT(*) FROM ItemList WHERE manproc_id = @p0 AND group_id = @p1", manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.ItemObject)))
    End Sub

    ''' <summary>The claims' list as a grid of the program holds it: the registry's presets.</summary>
    Private Class ClaimsGridState
        Inherits CreditorClaims.GridViewState

        Public Sub New()
            MyBase.New(New GALRIRIX.Common.UI.Base.BaseView())
        End Sub

        Public Overrides ReadOnly Property PredefinedFilters As IList
            Get
                Return GALRIRIX.GARTARO.Data.FO.RegistryClaimFO.Instance.PredefinedFilters
            End Get
        End Property

        Public Overrides ReadOnly Property GARTAROFilterType As GARTAROFilterTypes
            Get
                Return GARTAROFilterTypes.CreditorClaimFilter
            End Get
        End Property
    End Class

    ' A queue preset picked in the navigation panel (SectionController's "Filter.<name>") is applied
    ' at once: its conditions are all filled, so no dialog asks for them.
    <Fact>
    Public Sub QueuePresetIsAppliedWithoutADialog()
        Dim state As New ClaimsGridState()
        Assert.True(state.SelectFilter("Третья очередь. Требования, обеспеченные залогом", False))
        Assert.Equal(" WHERE (Registry.filter_queue = @filter_queue01) AND (Registry.filter_part = @filter_part11)",
                     New CreditorClaims.CustomFilterParams(state.CurrentFilter.First).FilterWhere)
    End Sub

    ' The inventory import's dialog offers the kinds the importer handles, and the debtors' debts
    ' need no group.
    <Fact>
    Public Sub InventoryImportOffersWhatItImports()
        Dim file = Path.Combine(Path.GetTempPath(), "inventory-" & _mark & ".xls")
        IO.File.WriteAllText(file, "")
        Using dialog As New CreditorClaims.FormImportKM(Guid.NewGuid())
            dialog.Show()
            Dim all As New List(Of Control)
            Dim walk As Action(Of Control) = Sub(c)
                                                 all.Add(c)
                                                 For Each child As Control In c.Controls
                                                     walk(child)
                                                 Next
                                             End Sub
            walk(dialog)
            Dim kind = all.OfType(Of ComboBox)().First()
            Assert.Equal({"Основные средства", "Материалы", "Дебиторская задолженность"}, kind.Items.Cast(Of String)().ToArray())
            all.OfType(Of TextBox)().First().Text = file
            kind.SelectedIndex = 2
            all.OfType(Of ComboBox)().Last().SelectedIndex = -1
            all.OfType(Of Button)().Single(Function(b) b.Text = "Импортировать").PerformClick()
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
            Assert.Equal(GALRIRIX.KmImport.typeKM.DebtorDepts, dialog.TypeKmForImport)
        End Using
    End Sub

End Class
