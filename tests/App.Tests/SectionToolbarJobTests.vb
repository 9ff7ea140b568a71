Imports System.Drawing
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The sections' toolbars as a user sees them: built by ArbitratorMenu.InitToolbar for the
' section joined to the main window, shown in a window and drawn to /tmp/toolbar-<section>.png.
Partial Public Class SectionPrintJobTests

    ' The windows OnScreen shows, closed when the test ends.
    Private Shared ReadOnly _screens As New List(Of Form)

    ' The toolbar shown in a window as wide as the screen: each button has its icon or caption, lies
    ' after the one before it, and something is drawn in its own place. Gives the button of the command
    ' (with its icon, from UIBase's icons), found at its middle.
    Private Shared Function OnScreen(ByVal toolbar As SectionToolbar, ByVal section As String, ByVal command As String) As Xceed.SmartUI.SmartItem
        Dim bar = toolbar.Bar
        Dim host = bar.Parent.Parent
        host.Dock = DockStyle.Fill
        Dim window As New Form With {.Width = 1280, .Height = 160}
        _screens.Add(window)
        window.Controls.Add(host)
        window.Show()
        Application.DoEvents()
        Using shot As New Bitmap(bar.Width, bar.Height)
            bar.DrawToBitmap(shot, New Rectangle(Point.Empty, bar.Size))
            shot.Save("/tmp/toolbar-" & section & ".png")
            Dim items = bar.Items.Cast(Of Xceed.SmartUI.SmartItem)().Where(Function(i) i.Visible).ToList()
            For k = 0 To items.Count - 1
                Dim b = Rectangle.Intersect(items(k).Bounds, New Rectangle(Point.Empty, bar.Size))
                Assert.True(items(k).Image IsNot Nothing OrElse items(k).Text <> "", section & ": " & items(k).Key)
                If k > 0 Then Assert.True(items(k).Bounds.Left >= items(k - 1).Bounds.Right, section & ": " & items(k).Key)
                Assert.True(Enumerable.Range(b.Left, b.Width).Any(Function(x) Enumerable.Range(b.Top, b.Height).Any(Function(y) shot.GetPixel(x, y).ToArgb() <> bar.BackColor.ToArgb())), section & ": " & items(k).Key)
                ' An add button's white caption stands on its dark background.
                If TypeOf items(k) Is GALRIRIX.GARTARO.UIBase.CustomToolAdd Then Assert.True(shot.GetPixel(b.Left + 12, b.Top + b.Height \ 2).GetBrightness() < 0.4F, section & ": " & items(k).Key)
            Next
        End Using
        Dim button = bar.Items.Cast(Of Xceed.SmartUI.SmartItem)().Single(Function(i) i.Key = command)
        Assert.NotNull(button.Image)
        Assert.Same(button, bar.GetItemAtPoint(New Point(button.Bounds.Left + button.Bounds.Width \ 2, button.Bounds.Top + button.Bounds.Height \ 2)))
        Return button
    End Function

    ' Each section's print button shows in its place on its toolbar; pressed, the claims list's prints
    ' the registry into the procedure's documents, without an error, for a procedure registered
    ' without an end date (the other sections print the rows selected in their grid, which Mono can't
    ' load: the tests above follow them, and the current payments' print the test below); the current
    ' payments' "Ещё" holds the distribution of a sum and the move to another queue, each with its queues,
    ' and their "Зарегистрировать требование" a new claim of each of the five queues.
    <Fact>
    Public Sub SectionsShowTheirPrintButtons()
        OnScreen(Open(Of Cases.MailOutController)("MailOutSection", Function(host) New Global.App.ClipboardParsing.MailOutPage(host)), "mail", "Print")
        OnScreen(Open(Of ActionController)("ActionSection", Function(host) New DocDocumentsDefState(host)), "actions", "Print")
        OnScreen(Open(Of Global.App.ClipboardParsing.LegalPersonControllerType)("AnalyticsRequestHistory"), "analytics", "PrintList")
        OnScreen(Open(Of AccountingListController)("AccountingAllSection"), "accounting", "ReportParams")

        ProcedureJobTests.ClosingWindows(AddressOf OnScreen(Open(Of RegistryClaimController)("RegistryClaimSection"), "claims", "Print").DoClick)
        Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM DocumentArchive WHERE manproc_id = @p0 AND document_id = @p1", Nothing,
                                                        _manProcId, GALRIRIX.GARTARO.Reports.RegistryGenerator.RegistryDocumentID)))

        RegistryCurController.RegistryCurControllerInstance = RegistryJobTests.Joined(Of CreditorClaimController)(_view)
        Dim payments = Open(Of CreditorClaimController)("RegistryClaimCurSection")
        Dim more = payments.Bar.Items("OtherMenu")
        Assert.Equal({"Распределить сумму", "Перенести в другую очередь"}, more.Items.Cast(Of Xceed.SmartUI.SmartItem)().Select(Function(i) i.Text))
        Assert.All(more.Items.Cast(Of Xceed.SmartUI.SmartItem)(), Sub(menu) Assert.Equal("1-я очередь", menu.Items(0).Text))
        Assert.Equal({"NewClaim1", "NewClaim2", "NewClaim3", "NewClaim4", "NewClaim5"}, payments.Bar.Items("NewClaimMenu").Items.Cast(Of Xceed.SmartUI.SmartItem)().Select(Function(i) CType(i.Tag, GALRIRIX.Common.UI.Base.Action).Command))
        OnScreen(payments, "payments", "PrintRegistryCurrent")
    End Sub

    ' A current claim as its card (CreditorClaimForm3) saves it through ClaimLinkDialogs.SaveChanges:
    ' the claim of the queue on a new line of its creditor, with sum, date and reason.
    Private Function CurrentClaim(ByVal creditor As String, ByVal queue As Byte, ByVal sum As Decimal) As Guid
        Dim contacts As New ContactDS()
        contacts.Contact.AddContactRow(ContactBO.NewContactRow(contacts))
        contacts.Contact(0).shortname = creditor
        Dim ds As New CreditorRegistryDS()
        Dim line = CreditorRegistryBO.NewCreditorRegistryRow(ds)
        line.number_line = CreditorRegistryBO.GetNextNumberLine(_manProcId, queue, 0, Guid.Empty, Nothing)
        line.contact_id = ContactBO.Create(contacts)
        line.queue = queue
        line.manproc_id = _manProcId
        ds.CreditorRegistry.AddCreditorRegistryRow(line)
        Dim claim = CreditorClaimBO.NewCreditorClaimRow(ds)
        claim.registry_id = line.registry_id
        claim.date_in = Date.Today
        claim.include = True
        claim.claim_date = Date.Today
        claim.claim_sum = sum
        claim.claim = "Договор " & creditor
        claim._queue = queue
        claim.canvote = False
        ds.CreditorClaim.AddCreditorClaimRow(claim)
        Assert.True(ClaimLinkDialogs.SaveChanges(ds, Nothing))
        Return claim.claim_id
    End Function

    ' The current payments' "Печать реестра", its options confirmed, makes the registry of current
    ' claims, which holds two claims of different queues and the payment of part of one
    ' (made, as the claim's card makes it, in its history): the paid sum and the rest of its queue.
    <Fact>
    Public Sub CurrentRegistryPrintHoldsTheClaimsAndThePayment()
        Dim light = CurrentClaim("ООО Свет " & _mark, 11, 1000D)
        CurrentClaim("ИП Охрана " & _mark, 13, 300D)
        Dim ds = CreditorClaimBO.GetById(light)
        Dim payment = ds.CreditorClaimHistory.NewCreditorClaimHistoryRow()
        payment.hist_id = Guid.NewGuid()
        payment.root_id = payment.hist_id
        payment.claim_id = light
        payment.manproc_id = _manProcId
        payment.date_paid = Date.Today
        payment.sum_paid = 400D
        payment.sum_rest = 600D
        ds.CreditorClaimHistory.AddCreditorClaimHistoryRow(payment)
        Assert.True(ClaimLinkDialogs.SaveChanges(ds, Nothing))

        RegistryCurController.RegistryCurControllerInstance = RegistryJobTests.Joined(Of CreditorClaimController)(_view)
        Dim print = Open(Of CreditorClaimController)("RegistryClaimCurSection").Bar.Items("PrintRegistryCurrent")
        Dim before = IO.Directory.GetFiles(Settings.Instance.TempFolder, "*.html")
        Dim seen As New List(Of Form)
        GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        ' Word (here its stand-in, which shows no window) opens the registry; the HTML it is made from is kept.
        GALRIRIX.ReportLib.Config.TheInstance.SkeletonMode = True
        Try
            ' The progress window closes itself: no window is closed while it is open.
            ProcedureJobTests.ClosingWindows(Sub()
                                                 GetType(StartupModule).GetMethod("InitReportLib", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
                                                 print.DoClick()
                                             End Sub,
                                             Sub(f)
                                                 seen.Add(f)
                                                 If TypeOf f Is CurrentRegistryForm Then CType(f, CurrentRegistryForm).btnOk.PerformClick()
                                             End Sub,
                                             Function() Application.OpenForms.OfType(Of GALRIRIX.ReportLib.GenerationView)().Any())
        Finally
            GALRIRIX.ReportLib.Config.TheInstance.SkeletonMode = False
            GALRIRIX.ReportLib.DocumentFactory.TheInstance.Reset()
        End Try
        Assert.Contains(seen, Function(f) TypeOf f Is CurrentRegistryForm)
        Assert.DoesNotContain(seen, Function(f) f.GetType().Name = "MessageBoxForm")
        ' Each element's values, as the registry's rows write them: "name=value;".
        Dim registry = String.Concat(System.Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(IO.Directory.GetFiles(Settings.Instance.TempFolder, "*.html").Except(before).Single(), GALRIRIX.ReportLib.Document.Encoding),
                                                                           "<td>([^<]*)</td>\s*<td>([^<]*)</td>").Cast(Of System.Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value & "=" & m.Groups(2).Value & ";"))
        Assert.Contains("queue=11;curr_debt_total=1000;payment_total=400;payment_rest=600;", registry)
        Assert.Contains("queue=13;curr_debt_total=300;payment_total=0;payment_rest=300;", registry)
        Assert.Matches("name_address=ООО Свет " & _mark & ";.*curr_debt=1000;index=0;payment=400;", registry)
        Assert.Matches("name_address=ИП Охрана " & _mark & ";.*curr_debt=300;", registry)
    End Sub

    ' The actions' list loaded as its section loads it (GridSectionControl.SetGridData: the grid's
    ' DataLoad with the section's default settings and controller, then RefreshView) and resized with
    ' its window sends "ResizeCtrl" to the section's controller, which shows no warning. (The grid view
    ' itself can't load under Mono, so the fit of its grid that the command makes isn't seen here.)
    <Fact>
    Public Sub ActionListLoadsAndResizesWithoutAWarning()
        Dim toolbar = Open(Of ActionController)("ActionSection", Function(host) New DocDocumentsDefState(host))
        Dim settings As New GALRIRIX.Common.USettings.GridSettings("Documents grid", GartaroState.UserName, "По умолчанию", True)
        GALRIRIX.Common.UI.Helpers.GridHelper.FillGridSettings(settings, {New GALRIRIX.Common.UI.Grids.ColumnInfo("dd_document_name", "Название документа", 400, True, True, Xceed.Grid.SortDirection.Ascending, 0),
                                                                          New GALRIRIX.Common.UI.Grids.ColumnInfo("a_name", "Мероприятие", 300, True, False, Xceed.Grid.SortDirection.Ascending, 1)})
        GALRIRIX.Common.UI.Helpers.GridHelper.SetGroupGridInfo(settings, "a_name")
        Dim window As New Form With {.Width = 900, .Height = 300}
        _screens.Add(window)
        Dim list As New GALRIRIX.GARTARO.UIBase.BaseXceedListControl With {.Dock = DockStyle.Fill}
        window.Controls.Add(list)
        Dim seen As New List(Of Form)
        ProcedureJobTests.ClosingWindows(Sub()
                                             window.Show()
                                             list.DataLoad(settings, GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, toolbar.Shown.DataSource, True)
                                             list.RefreshView()
                                             window.Width = 1200
                                             Application.DoEvents()
                                         End Sub, AddressOf seen.Add)
        Assert.DoesNotContain(seen, Function(f) f.GetType().Name = "MessageBoxForm")
    End Sub

    ' "Привязать шаблон документа" of an action (its row "Добавить шаблон документа" in the action
    ' section) opens the template list, and the template chosen there (a double click) is bound to
    ' the action: the dialog and the binding ActionController.ViewAction runs (it reads the main
    ' window, WPF, to own the dialog; the section's refresh after it reads the grid view, WPF too).
    <Fact>
    Public Sub ActionBindsTheChosenTemplate()
        Dim toolbar = Open(Of ActionController)("ActionSection", Function(host) New DocDocumentsDefState(host))
        Dim action = toolbar.Shown.DataSource.Rows.Cast(Of ViewDocumentsDS.ViewDocumentsRow)().Single()
        Assert.Equal(ActionGridViewState.AddTemplateRowName, action.dd_document_name)
        Using dialog As New CustomDocument(action.procedure_id, Nothing, TemplateListView.DocumentListMode.DocumentAdd)
            Dim chosen = Guid.Empty
            ProcedureJobTests.ClosingWindows(Sub() dialog.ShowDialog(),
                                             Sub(f)
                                                 Dim list = f.Controls.OfType(Of TemplateListView)().SingleOrDefault()
                                                 If list Is Nothing OrElse chosen <> Guid.Empty Then Return
                                                 Dim grid = list.Controls.OfType(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)().Single().Grid
                                                 grid.CurrentRow = grid.DataRows(0)
                                                 chosen = list.GetSelectedDocumentId()
                                                 list.Controller.DoCommand("DClick")
                                             End Sub)
            Assert.Equal(DialogResult.OK, dialog.DialogResult)
            Assert.NotEqual(Guid.Empty, chosen)
            ProcedureJobTests.ClosingWindows(Sub() GetType(ActionController).GetMethod("AddDocumentToAction", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                                 Invoke(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, {action.procedure_id, action.action_id, dialog.DocumentID}))
            Assert.Equal(1L, CLng(DataAccess.ExecuteScalar("SELECT COUNT(*) FROM ActionDocument WHERE action_id = @p0 AND document_id = @p1", Nothing, action.action_id, chosen)))
        End Using
    End Sub

    ' The template picker opens without a warning, and «мероприятиям» chosen in its grouping box
    ' groups its templates by action (they open grouped by category).
    <Fact>
    Public Sub TemplatePickerRegroupsByItsBox()
        Dim seen As New List(Of Form)
        Dim groups As New List(Of String)
        Using dialog As New CustomDocument(_procedureId, Nothing, TemplateListView.DocumentListMode.DocumentAdd)
            ProcedureJobTests.ClosingWindows(Sub()
                                                 dialog.Show()
                                                 Dim list = dialog.Controls.OfType(Of TemplateListView)().Single()
                                                 Dim grid = list.Controls.OfType(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)().Single().Grid
                                                 groups.Add(CType(grid.DataRows(0).ParentGroup, Xceed.Grid.Group).GroupBy)
                                                 Dim box = list.Controls.OfType(Of Xceed.SmartUI.Controls.ToolBar.SmartToolBar)().Single().Controls.OfType(Of ComboBox)().Single()
                                                 box.SelectedItem = box.Items.Cast(Of Object)().Single(Function(i) i.ToString() = "мероприятиям")
                                                 groups.Add(CType(grid.DataRows(0).ParentGroup, Xceed.Grid.Group).GroupBy)
                                             End Sub, AddressOf seen.Add)
        End Using
        Assert.DoesNotContain(seen, Function(f) f.GetType().Name = "MessageBoxForm")
        Assert.Equal({"groupname", "actionname"}, groups)
    End Sub

End Class
