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

    Private Shared Function NewContact(ByVal name As String, ByVal type As DBCommon.ContactType) As Guid
        Dim ds As New ContactDS()
        Dim row = ContactBO.NewContactRow(ds)
        row.type_id = DBCommon.GetGuid(type)
        row.lastname = name
        Return ContactBO.Create(ds)
    End Function

    ''' <summary>Pumps the messages until the condition holds (or 20 seconds pass).</summary>
    Private Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 20000)
        Dim until = DateTime.Now.AddMilliseconds(milliseconds)
        While Not condition() AndAlso DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Sub Pump(ByVal milliseconds As Integer)
        WaitUntil(Function() False, milliseconds)
    End Sub

    ''' <summary>Once a form of the type shows (a modal dialog the job opens), acts on it.</summary>
    Private Shared Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                   If form Is Nothing Then Return
                                   timer.Stop()
                                   act(form)
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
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

        Assert.Equal({"Основные средства"}, offered)
        Dim row = Assert.Single(ItemListBO.GetByGroup(manProcId, DBCommon.GetGuid(DBCommon.SystemItemGroups.matAssets)).ItemList)
        Assert.Equal({"Склад " & _mark, "500000"}, {row.name, row.price_balance.ToString()})
    End Sub

End Class
