Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.Interop.Application1C.Objects

''' <summary>The estate import from 1C, run over the 1C stand-in's infobase folder.</summary>
Public Class Import1CTests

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

End Class
