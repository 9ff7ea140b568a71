Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports Newtonsoft.Json.Linq

' On a typed-in registration: the claims the claim card saves (no procedure of their own) in the
' claims list, numbered, and in the meeting's lists; building claims imported from the template in
' the premises' list, numbered and printed; two meetings created and saved on the meetings page
' (on the manager, user and procedure type that NullDefaultJobTests makes).
Partial Public Class NullDefaultJobTests

    ' A procedure typed in (ProcedureCreateForm, then ProcedureRegistrar's SaveProcedure), chosen in
    ' the main window.
    Private Function Chosen(ByVal debtorName As String, ByRef info As CourtProcedureInfo) As GartaroState
        info = Register(debtorName & " " & _mark)
        GartaroState.Manager_ID = _managerId
        Return New GartaroState(New RegistryJobTests.MainView()) With {.ProcedureID = _procedureId, .DebtorID = info.Debtor.Id}
    End Function

    ' Three claims of the third queue saved with the claim card's steps: the claims list shows them,
    ' numbered 1 to 3, and the meeting's members and notice list hold their creditors.
    <Fact>
    Public Sub ClaimsOfTheCardAreListedNumberedAndMet()
        Dim info = Register("ООО Реестр " & _mark)
        Dim controller = MeetingsSection(info)
        Dim names = {"ООО Первый", "ООО Второй", "ООО Третий"}.Select(Function(n) n & " " & _mark).ToList()
        names.ForEach(Sub(n) RegistryJobTests.RegisterClaim(info.ManProcId, n, 3, 2, 500D))

        Dim listed = New CreditorClaimsPage(New RegistryJobTests.MainView()).DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)()
        Assert.Equal(names, listed.OrderBy(Function(c) c.claim_no).Select(Function(c) c._name))
        Assert.Equal({1L, 2L, 3L}, listed.Select(Function(c) c.claim_no).OrderBy(Function(n) n))
        Dim creditors = listed.Select(Function(c) c._contact_id.ToString()).OrderBy(Function(id) id)
        For Each list In {controller.GetCreditorsForNotification("""2025-03-10T00:00:00"""), controller.GetCreditorsForMembers("""2025-03-10T00:00:00""")}
            Assert.Equal(creditors, JArray.Parse(list).Select(Function(m) m("id").ToString()).OrderBy(Function(id) id))
        Next
    End Sub

    ' A queue preset chosen in the claims list (its navigation's "Первая очередь") lists the claims
    ' of that queue only.
    <Fact>
    Public Sub QueuePresetListsItsClaims()
        Dim info As CourtProcedureInfo = Nothing
        Dim state = Chosen("ООО Очереди", info)
        RegistryJobTests.Joined(Of MainMenuController)(CType(state.View, RegistryJobTests.MainView))
        RegistryJobTests.RegisterClaim(info.ManProcId, "ООО Первоочередной " & _mark, 1, 1, 100D)
        RegistryJobTests.RegisterClaim(info.ManProcId, "ООО Третьеочередной " & _mark, 3, 2, 300D)
        Dim page As New CreditorClaimsPage(New RegistryJobTests.MainView())
        Assert.True(page.SelectFilter("Первая очередь", False))
        Assert.Equal({"ООО Первоочередной " & _mark}, page.DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().Select(Function(c) c._name))
    End Sub

    ' The same preset chosen in the creditors' registry lists the creditors of that queue only.
    <Fact>
    Public Sub QueuePresetListsItsCreditors()
        Dim info As CourtProcedureInfo = Nothing
        Dim state = Chosen("ООО Реестр очередей", info)
        RegistryJobTests.Joined(Of MainMenuController)(CType(state.View, RegistryJobTests.MainView))
        RegistryJobTests.RegisterClaim(info.ManProcId, "ООО Первоочередной " & _mark, 1, 1, 100D)
        RegistryJobTests.RegisterClaim(info.ManProcId, "ООО Третьеочередной " & _mark, 3, 2, 300D)
        Dim panel As New CreditorRegistryPanel(New RegistryJobTests.MainView())
        Assert.True(panel.SelectFilter("Первая очередь", False))
        Assert.Equal({"ООО Первоочередной " & _mark}, panel.DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorRegistryRow)().Select(Function(c) c._name))
    End Sub

    ' Two claims for flats of one house and a money claim with its claim date typed under the columns
    ' of the premises' import template (RegistryJobTests.BuildingImportTemplateOpens reads them) on a
    ' builder's typed-in registration, imported as the clipboard import goes on after its dialog (it
    ' reads the main window, MainForm2, which holds WPF), the house's sums included: the premises'
    ' list shows the flats numbered 1 and 2, the house's paid sum is theirs, and the premises'
    ' registry prints them with the house the import made (its address left empty).
    <Fact>
    Public Sub BuildingClaimsImportedFromTheTemplateAreListedAndPrinted()
        Dim info As CourtProcedureInfo = Nothing
        Dim state = Chosen("ООО Застройщик", info)
        RegistryJobTests.Joined(Of MainMenuController)(CType(state.View, RegistryJobTests.MainView))
        ' A builder, as the debtor's card saves one.
        DataAccess.Execute("UPDATE Deptor SET category = @p1 WHERE deptor_id = @p0", Nothing, info.Debtor.Id, DeptorBO.BuilderCategory)
        Dim names = {"Дольщиков Д. Д.", "Квартиров К. К."}.Select(Function(n) n & " " & _mark).ToList()
        Dim rows = names.Concat({"Денежкин Д. Д. " & _mark}).Select(Function(name, i)
                                    Dim cells = Enumerable.Repeat("", 39).ToArray()
                                    cells(0) = CStr(i + 1) : cells(1) = "10.01.2024" : cells(3) = name : cells(14) = "1500" : cells(16) = CStr(12 + i)
                                    cells(24) = If(i < 2, "Требование о передаче жилого помещения", "Денежное требование") : cells(30) = "ЖК Заря" : cells(31) = "5"
                                    If i = 2 Then cells(22) = "15.01.2024" : cells(23) = "700"
                                    Return CType(App.ClipboardParsing.ClipboardImportInfo.Parse(String.Join(vbTab, cells), True), GALRIRIX.GARTARO.Domain.RegistryBuilding.RegistryBuildingImportInfo)
                                End Function).ToList()
        CardJobTests.AsLoggedIn(Sub()
                                    Dim buildings = Cases.RegistryImporter.ImportRegistryItems(rows, info.ManProcId, "Решение суда", True)
                                    GetType(RegistryClipboardImporter).GetMethod("UpdateBuildingSums", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New RegistryClipboardImporter(), {buildings})
                                End Sub)

        Assert.Equal(3000D, BuildingBO.GetByManProc(info.ManProcId).Building.Single().building_sum)
        Dim listed = New RegistryClaimBuildingsState(New RegistryJobTests.MainView()).DataSource.Rows.Cast(Of CreditorRegistryDS.CreditorClaimRow)().Where(Function(c) c._queue = 100)
        Assert.Equal(names, listed.OrderBy(Function(c) c.claim_no).Select(Function(c) c._name))
        Assert.Equal({1L, 2L}, listed.Select(Function(c) c.claim_no).OrderBy(Function(n) n))
        Dim content = RegistryJobTests.PrintBuildings(info.ManProcId)
        For Each expected In names.Concat({"ЖК Заря № 5"})
            Assert.Contains(expected, content)
        Next
    End Sub

    ' Two meetings created one after the other on the meetings page, the page saved after each:
    ' each is stored under its own id with what its page last held.
    <Fact>
    Public Sub TwoMeetingsAreCreatedAndSaved()
        Dim info = Register("ООО Два собрания " & _mark)
        Dim controller = MeetingsSection(info)
        controller.GetCurrentAssemblyJson()
        Dim ids = {Guid.NewGuid(), Guid.NewGuid()}
        For i = 0 To 1
            Dim id = ids(i)
            Dim page = Function(address As String) "{""idСобрания"":""" & id.ToString() & """,""видСобрания"":""очное"",""датаСобрания"":""2025-0" & (3 + i) & "-10T10:00:00""," &
                       """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                       """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                       """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false},""адресСобрания"":{""полныйАдрес"":""" & address & """}}"
            controller.CreateNewAssembly(page("г. Тверь"))
            controller.SaveAssemblyJson(page("г. Тверь, ул. Мира, " & i))
        Next
        Dim stored = DataAccess.Fill(New DataTable(), "SELECT assembly_id, json FROM Assembly WHERE manproc_id = @p0", Nothing, info.ManProcId).Rows.Cast(Of DataRow)() _
            .ToDictionary(Function(r) CType(r(0), Guid), Function(r) JObject.Parse(CStr(r(1)))("адресСобрания")("полныйАдрес").ToString())
        Assert.Equal(2, stored.Count)
        Assert.Equal({"г. Тверь, ул. Мира, 0", "г. Тверь, ул. Мира, 1"}, ids.Select(Function(id) stored(id)))
    End Sub

    ' A meeting created while another is open on the meetings page: the open one keeps what it
    ' holds, the new one is stored with its own date and as the absentee meeting its kind makes it.
    <Fact>
    Public Sub MeetingCreatedOverAnOpenOneLeavesIt()
        Dim info = Register("ООО Открытое собрание " & _mark)
        Dim controller = MeetingsSection(info)
        controller.GetCurrentAssemblyJson()
        Dim ids = {Guid.NewGuid(), Guid.NewGuid()}
        Dim page = Function(i As Integer) "{""idСобрания"":""" & ids(i).ToString() & """,""видСобрания"":""электронное"",""датаСобрания"":""2025-0" & (3 + i) & "-10T10:00:00""," &
                   """началоОзнакомленияСМатериалами"":""2025-03-01T09:00:00"",""окончаниеОзнакомленияСМатериалами"":""2025-03-09T18:00:00""," &
                   """началоРегистрации"":""2025-03-10T09:00:00"",""окончаниеРегистрации"":""2025-03-10T09:55:00""," &
                   """статусСобрания"":{""собраниеПроведено"":false,""собраниеНеСостоялось"":false},""адресСобрания"":{""полныйАдрес"":""г. Тверь, " & i & """}}"
        controller.CreateNewAssembly(page(0))
        controller.SetCurrentAssemblyById(ids(0).ToString())
        controller.CreateNewAssembly(page(1))
        For i = 0 To 1
            Dim stored As New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(ids(i))
            Assert.Equal("г. Тверь, " & i, JObject.Parse(stored.Json)("адресСобрания")("полныйАдрес").ToString())
            Assert.Equal(New Date(2025, 3 + i, 10, 10, 0, 0), stored.AssemblyDate)
            Assert.True(stored.IsAbsentee)
        Next
    End Sub

End Class
