Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.Interop.KmImport
Imports GALRIRIX.Interop.Application1C.Objects

''' <summary>The estate import from 1C, run over the 1C stand-in's infobase folder.</summary>
Public Class Import1CTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>The import dialog offers the groups of fixed assets that the 1C infobase holds, in their order.</summary>
    <Fact>
    Public Sub GroupsOfFixedAssetsAreReadFrom1C()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        Dim groups = infobase.Tables.Add("Перечисление.ГруппыОС")
        groups.Columns.Add("Имя")
        groups.Rows.Add("Здания")
        groups.Rows.Add("Машины")
        infobase.WriteXml(Path.Combine(folder, "infobase.xml"))

        Dim server As New Server1C()
        Assert.True(server.Initialize(String.Format("/d""{0}"" ", folder)))
        Dim items = EnumImport1C.ImportEnum("ГруппыОС", server)

        Assert.Equal({"Здания", "Машины"}, items.Select(Function(g) g.Identifier).ToArray())
    End Sub

    ''' <summary>
    ''' Fixed assets of the chosen 1C group go into the estate with their balance of account 01 at the
    ''' end of the calculated period, as Km_Import_1c runs the import (1C opened without /d, from its
    ''' default infobase).
    ''' </summary>
    <Fact>
    Public Sub FixedAssetsOfTheChosenGroupAreImportedWithTheirBalances()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim infobase As New DataSet("ИнформационнаяБаза")
        Dim groups = infobase.Tables.Add("Перечисление.ГруппыОС")
        groups.Columns.Add("Имя")
        groups.Rows.Add("Здания")
        groups.Rows.Add("Машины")
        Dim assets = infobase.Tables.Add("Справочник.ОсновныеСредства")
        assets.Columns.AddRange({New DataColumn("Код"), New DataColumn("Наименование"), New DataColumn("ГруппаОС")})
        assets.Rows.Add("000001", "Склад", "Перечисление.ГруппыОС:Здания")
        assets.Rows.Add("000002", "Станок", "Перечисление.ГруппыОС:Машины")
        Dim totals = infobase.Tables.Add("БухИтоги")
        totals.Columns.AddRange({New DataColumn("Счет"), New DataColumn("Субконто"), New DataColumn("Дата"), New DataColumn("Сумма")})
        totals.Rows.Add("01.1", "Справочник.ОсновныеСредства:000001", "2024-01-10", "500000")
        totals.Rows.Add("01.1", "Справочник.ОсновныеСредства:000001", "2024-02-15", "-100000")
        totals.Rows.Add("01.1", "Справочник.ОсновныеСредства:000002", "2024-01-10", "70000")
        infobase.WriteXml(Path.Combine(folder, "infobase.xml"))
        Environment.SetEnvironmentVariable("V1CENTERPRISE_INFOBASE", folder)
        Dim manprocId = Guid.NewGuid()
        Dim group = EstateImportTests.NewGroup(manprocId)

        Using provider As New App1CProvider()
            provider.OpenApp1C()
            Dim onDate As Date = provider.Server1C.EndOfCalculatedPeriodBT()
            Dim buildings = EnumImport1C.ImportEnum("ГруппыОС", provider.Server1C)(0)
            Dim importer As New OSImport1C()
            Dim bo As New OSImportBO(manprocId, group.group_id, buildings) With {.logReport = New WriteLog()}
            importer.DoQuery(onDate, provider.Server1C)
            Dim item = importer.GetNextKmItem()
            While item IsNot Nothing
                bo.AddKmItem(item)
                item = importer.GetNextKmItem()
            End While
            bo.AddItems()
            Assert.Equal(#2/29/2024#, onDate)
        End Using

        Dim row = Assert.Single(ItemListBO.GetByGroup(manprocId, group.group_id).ItemList)
        Assert.Equal("Склад", row.name)
        Assert.Equal("000001", row.inventory_number)
        Assert.Equal(400000.0, row.price_balance)
    End Sub

    ''' <summary>
    ''' A financial report saved from 1C (XmlLoader1С) fills the analysis' row of its year: the balance
    ''' lines and the non-current total in the b columns, the profit-and-loss lines and the net profit
    ''' in the r columns. The row is made as the analysis dialog makes it, every figure 0.
    ''' </summary>
    <Fact>
    Public Sub FinancialReportFrom1CFillsTheBalanceAndTheProfitLines()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        System.IO.File.WriteAllText(file, "<Файл><Документ ОтчетГод=""2023"" ОКЕИ=""384""><Баланс><Актив>" &
            "<ВнеОбА СумОтч=""500""><ОснСр СумОтч=""400""/><ПрочВнеОбА СумОтч=""100""/></ВнеОбА></Актив></Баланс>" &
            "<ПрибУб><ПрибУбДоНал СумОтч=""90""/><ИзмНалАктив СумОтч=""5""/><ТекНалПриб СумОтч=""-25""/><ЧистПрибУб СумОтч=""70""/></ПрибУб></Документ></Файл>")
        Dim analysisId = Guid.NewGuid()
        Dim figures As New FinanalizDataDS()
        Dim data = figures.FinanalizData.NewFinanalizDataRow()
        For Each column As DataColumn In figures.FinanalizData.Columns
            If column.DataType Is GetType(Double) Then data(column) = 0.0
        Next
        data.data_id = Guid.NewGuid()
        data.finanaliz_id = analysisId
        data.date_pick = #12/31/2023#
        figures.FinanalizData.AddFinanalizDataRow(data)

        Dim loader As New XmlLoader1С(figures, analysisId, file)
        Assert.True(loader.TryToLoad(1000, New ArrayList From {#12/31/2023#}))
        loader.MergeDataSets()

        Dim row = figures.FinanalizData(0)
        Assert.Equal({400.0, 100.0, 500.0}, {row.b120, row.b150, row.b190})
        Assert.Equal({90.0, 5.0, -25.0, 70.0}, {row.r140, row.r141, row.r150, row.r190})
    End Sub

End Class
