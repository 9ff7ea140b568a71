Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail
Imports GALRIRIX.GARTARO.Domain.Procedures
Imports GARTARO.Data.CS.ProcedureRegister

' Printing and deleting from the sections as the main window joins them: the section's controller
' on the main window's state, the toolbar ArbitratorMenu builds for it, the button pressed. A list's
' grid view (GridSectionControl) can't even be loaded under Mono (its search panel is WPF), and the
' selected rows are read through it: a command on a selection is followed from the nearest point
' without it, the print or deletion the command calls on the rows the section's state shows.
Public Class SectionPrintJobTests
    Implements IClassFixture(Of DatabaseFixture)
    Implements IDisposable

    Private ReadOnly _mark As String = Guid.NewGuid().ToString("N").Substring(0, 10)
    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _userId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private ReadOnly _view As New RegistryJobTests.MainView()
    Private ReadOnly _state As GartaroState
    Private ReadOnly _manProcId As Guid

    ' A procedure registered through its registration form, chosen in the main window.
    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Печатов', 'Иван', 'Петрович', TRUE)", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel, manager_id) VALUES (@p0, @p1, 1, @p2)", Nothing, _userId, "print-" & _mark, _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, _procedureId, "Конкурсное производство " & _mark)
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority) VALUES (@p0, @p1, @p2, 1)", Nothing, Guid.NewGuid(), _procedureId, "Опубликовать сообщение " & _mark)
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = _userId}
        If GAppContext.Instance.MainForm Is Nothing Then GAppContext.Instance.MainForm = New Form()
        Dim info = CardJobTests.RegisterTyped(_managerId, _userId, _procedureId, "ООО Печать " & _mark, "", "Арбитражный суд " & _mark)
        _manProcId = info.ManProcId
        _state = New GartaroState(_view) With {.ProcedureID = _procedureId, .DebtorID = info.Debtor.Id}
        GartaroState.Manager_ID = _managerId
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _screens.ForEach(Sub(w) w.Dispose())
        _screens.Clear()
        RegistryJobTests.Unjoined()
    End Sub

    ' The section opened: its controller joined to the main window, and the toolbar ArbitratorMenu
    ' builds for it (on the state of the section's list, when it has one: its rows).
    Private Function Open(Of T As SectionController)(ByVal section As String, Optional ByVal listState As Func(Of ArbitratorMenu, GridViewState) = Nothing) As SectionToolbar
        RegistryJobTests.Joined(Of T)(_view)
        _state.CurrentSection = section
        Dim host As New ArbitratorMenu()
        host.State = If(listState Is Nothing, New GridViewState(host), listState(host))
        host.InitToolbar()
        Return New SectionToolbar(host)
    End Function

    ' The buttons of a section's toolbar by their commands; Press clicks one, the windows it opens
    ' closed (seen first). Shown is the section's list state.
    Private Class SectionToolbar
        Private ReadOnly _toolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
        Public ReadOnly Shown As GridViewState
        Public Sub New(ByVal host As ArbitratorMenu)
            _toolbar = host.Controls("pnlTop").Controls.OfType(Of Xceed.SmartUI.Controls.ToolBar.SmartToolBar)().Single()
            Shown = CType(host.State, GridViewState)
        End Sub
        Public ReadOnly Property Bar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
            Get
                Return _toolbar
            End Get
        End Property
        Public ReadOnly Property Commands As String()
            Get
                Return _toolbar.Items.Cast(Of Xceed.SmartUI.SmartItem)().Select(Function(i) i.Key).ToArray()
            End Get
        End Property
        Public Sub Press(ByVal command As String, Optional ByVal seen As Action(Of Form) = Nothing)
            Dim button = _toolbar.Items.Cast(Of Xceed.SmartUI.SmartItem)().Single(Function(i) i.Key = command)
            ProcedureJobTests.ClosingWindows(Sub() button.DoClick(), seen)
        End Sub
    End Class

    ' An outgoing letter as its card stores it (the card holds WPF).
    Private Sub NewLetter(ByVal addressee As String)
        Dim ds As New MailOutDS()
        Dim letter = MailOutBO.NewMailOutRow(ds)
        letter.manproc_id = _manProcId
        letter.mail_number = MailOutBO.GetNextMailNumber(_manProcId, Nothing)
        letter.sender = addressee
        letter.document_name = "Уведомление"
        letter.send_date = Date.Today
        ds.MailOut.AddMailOutRow(letter)
        MailOutBO.Create(ds)
    End Sub

    Private Function Letters() As MailOutDS.MailOutRow()
        Return MailOutBO.GetByManProcId(_manProcId).MailOut.ToArray()
    End Function

    ' The outgoing letters' toolbar offers "Печать", which prints the journal of the selected letters:
    ' a letter in a postal registry is "Включено", one outside "Не включено".
    <Fact>
    Public Sub OutgoingJournalMarksTheLettersInARegistry()
        NewLetter("ФНС России " & _mark)
        Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        NewLetter("ПАО Банк " & _mark)
        Dim toolbar = Open(Of Cases.MailOutController)("MailOutSection", Function(host) New Global.App.ClipboardParsing.MailOutPage(host))
        Assert.Contains("Print", toolbar.Commands)
        ProcedureJobTests.ClosingWindows(Sub() GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintMailOutList(toolbar.Shown.DataSource.Rows.Cast(Of DataRow)().ToList()))
        Dim rows = MailJobTests.Printed("MailOutList").Split({"<tr>"}, StringSplitOptions.None)
        Assert.Contains(">Включено<", rows.Single(Function(r) r.Contains("ФНС России " & _mark)))
        Assert.Contains(">Не включено<", rows.Single(Function(r) r.Contains("ПАО Банк " & _mark)))
    End Sub

    ' The action list's toolbar offers "Печать", which prints the selected actions of the procedure.
    <Fact>
    Public Sub ActionListPrintsTheSelectedActions()
        Dim toolbar = Open(Of ActionController)("ActionSection", Function(host) New DocDocumentsDefState(host))
        Assert.Contains("Print", toolbar.Commands)
        Dim action = toolbar.Shown.DataSource.Rows.Cast(Of ViewDocumentsDS.ViewDocumentsRow)().Single()
        ProcedureJobTests.ClosingWindows(Sub() GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintActionList(New List(Of DataRow) From {action}))
        Assert.Contains("Опубликовать сообщение " & _mark, MailJobTests.Printed("ActionList"))
    End Sub

    ' The analytics requests' toolbar offers "Печать списка", which prints the selected requests (come
    ' from the service); a browser page of the analytics offers no print.
    <Fact>
    Public Sub AnalyticsListPrintsTheSelectedRequests()
        Const prefix = "http://127.0.0.1:18793/"
        Dim email = "print-" & _mark & "@localhost"
        RobotJobTests.AtAnalyticsService(prefix, email,
            Sub()
                RobotJobTests.Serving(prefix, email, "{""code"": ""P-" & _mark & """, ""type"": ""company"", ""inn"": ""7707083893"", ""ogrn"": ""1027700132195"", ""status"": ""1"", ""date_start"": ""2024-01-10"", ""access"": ""1"", ""name"": ""ООО Проверка " & _mark & """, ""email"": """ & email & """, ""message"": ""<p>Сведения</p>""}",
                                      AddressOf RobotJobTests.RunCheck)
                Dim toolbar = Open(Of Global.App.ClipboardParsing.LegalPersonControllerType)("AnalyticsRequestHistory", Function(host) New CourtRecords.RequestHistoryState(host))
                Assert.Contains("PrintList", toolbar.Commands)
                ProcedureJobTests.ClosingWindows(Sub() GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintAnalyticsList(toolbar.Shown.DataSource.Rows.Cast(Of DataRow)().ToList()))
                Assert.Contains("ООО Проверка " & _mark, MailJobTests.Printed("AnalyticsList"))
                Assert.DoesNotContain("PrintList", Open(Of CardIndex.CardIndexController)("AnalyticsCardIndex").Commands)
            End Sub)
    End Sub

    ' A letter of a postal registry of two deleted by the outgoing letters' section (its "Удалить"
    ' deletes each selected letter by DeleteRecord) leaves the registry a count of 1.
    <Fact>
    Public Sub DeletedLetterLeavesItsRegistryTheOtherOne()
        NewLetter("Росреестр " & _mark)
        NewLetter("УФССП России " & _mark)
        Dim registry = Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        Dim toolbar = Open(Of Cases.MailOutController)("MailOutSection", Function(host) New Global.App.ClipboardParsing.MailOutPage(host))
        Assert.Contains("DeleteMail", toolbar.Commands)
        Dim letter = toolbar.Shown.DataSource.Rows.Cast(Of MailOutDS.MailOutRow)().Single(Function(l) l.sender.StartsWith("Росреестр"))
        GetType(Cases.MailOutController).GetMethod("DeleteRecord", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, {letter.mail_id})
        Assert.Equal(1, Letters().Length)
        Assert.Equal("1", MailRegistryBO.GetById(_manProcId, registry.registry_id).MailRegistry(0)("mail_count").ToString())
    End Sub

    ' "Реестр писем" after a registry was deleted gives a number no registry has.
    <Fact>
    Public Sub NewRegistryTakesANumberNoRegistryHas()
        For Each addressee In {"Первый", "Второй", "Третий"}
            NewLetter(addressee & " " & _mark)
            Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        Next
        Dim registries = MailRegistryBO.GetByFilter(_manProcId, String.Empty, Nothing)
        registries.MailRegistry.Single(Function(r) r.registry_number = "1").Delete()
        MailRegistryBO.Update(registries)
        NewLetter("Четвёртый " & _mark)
        Dim made = Cases.MailOutController.MakeMailRegistry(_manProcId, Letters())
        Assert.Equal({"2", "3", "4"}, MailRegistryBO.GetByFilter(_manProcId, String.Empty, Nothing).MailRegistry.Select(Function(r) r.registry_number).OrderBy(Function(n) n))
        Assert.Equal("4", made.registry_number)
    End Sub

End Class
