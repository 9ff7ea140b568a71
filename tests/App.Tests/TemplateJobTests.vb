Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The windows of these tests (and of the other classes' window tests) are closed by timers that
' close every open window, so the classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The jobs of the documents and actions section (ActionController's dialogs), the template list
' and the action log: a template of the user's own made, listed, cloned and deleted,
' a document generated from it, the work plan, a deleted task found in the log.
Public Class TemplateJobTests
    Implements IClassFixture(Of DatabaseFixture), IDisposable

    Private ReadOnly _managerId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()
    Private ReadOnly _actionId As Guid = Guid.NewGuid()
    Private ReadOnly _deptorId As Guid = Guid.NewGuid()
    Private ReadOnly _manProcId As Guid

    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Сидоров', 'Олег', 'Ильич', TRUE)", Nothing, _managerId)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name, shortname, managertitle) VALUES (@p0, @p1, 'КП', 'Конкурсный управляющий')", Nothing, _procedureId, "Процедура " & _procedureId.ToString("N"))
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, description, priority) VALUES (@p0, @p1, 'Инвентаризация', 'Провести инвентаризацию имущества', 1)", Nothing, _actionId, _procedureId)
        _manProcId = NewProcedure(_deptorId)
        GartaroState.Manager_ID = _managerId
        Dim userId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO UserList (user_id, login, accesslevel) VALUES (@p0, @p1, 1)", Nothing, userId, "tpl-" & userId.ToString("N"))
        GartaroState.CurrentUser = New GARTARO.Domain.User With {.Id = userId}
    End Sub

    ' The controller a test joined leaves the program's shared state as it found it.
    Public Sub Dispose() Implements IDisposable.Dispose
        RegistryJobTests.Unjoined()
    End Sub

    Private Function NewProcedure(ByVal deptorId As Guid) As Guid
        Dim manProcId = Guid.NewGuid()
        Dim courtId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Contact (contact_id, lastname) VALUES (@p0, 'Арбитражный суд Тверской области')", Nothing, courtId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex, post_index, region1, city, a_address) VALUES (@p0, @p1, 0, '170100', 'Тверская обл.', 'г. Тверь', 'ул. Мира, 1')", Nothing, deptorId, "ООО Должник " & deptorId.ToString("N"))
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed, contact_id, procedure_finish) VALUES (@p0, @p1, @p2, @p3, FALSE, @p4, @p5)",
                           Nothing, manProcId, _managerId, deptorId, _procedureId, courtId, New Date(2026, 6, 1))
        Return manProcId
    End Function

    Private Shared Sub Fill(ByVal dialog As Form, ByVal name As String)
        dialog.Controls.OfType(Of TextBox)().First().Text = name
        dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
    End Sub

    Private Shared Function TemplateFile(ByVal documentId As Guid) As String
        Return GALRIRIX.GARTARO.Reports.TemplatesFM.FullTemplateFileName(DocumentBO.GetRowById(documentId).template)
    End Function

    ''' <summary>
    ''' "Создать шаблон" of the action section as ActionController.CreateCustomDocument runs it (the
    ''' section controllers can't be made under Mono: their constructor reaches the main window's
    ''' WPF): the dialog, then the new template linked to the current action.
    ''' </summary>
    Private Function MakeTemplate(ByVal name As String) As Guid
        Using dialog As New TemplateDocumentForm(New TemplateDocumentForm.Parameters(Nothing, TemplateDocumentForm.OpenMode.NewTemplate, ""))
            Dim result As DialogResult
            ProcedureJobTests.ClosingWindows(Sub() result = dialog.ShowDialog(), Sub(f) If f Is dialog Then Fill(f, name))
            Assert.Equal(DialogResult.OK, result)
            Assert.True(dialog.IsOpenDocument)
            Dim message As String = Nothing
            Assert.True(ActionDocumentBO.AddDocumentToAction(_procedureId, _actionId, dialog.DocumentID, message))
            Return dialog.DocumentID
        End Using
    End Function

    ' "Создать шаблон" of the action section: the template of the user's own starts as the empty
    ' template, is linked to the action and has a group row (so it opens for editing and is listed);
    ' the template list shows it, clones it into a template of its own file, deletes the clone and
    ' renames the template (its properties).
    <Fact>
    Public Sub CustomTemplateIsMadeListedClonedAndDeleted()
        Dim name = "Мой шаблон " & _actionId.ToString("N")
        Dim documentId = MakeTemplate(name)
        Assert.True(DocumentBO.GetRowById(documentId).custom)
        ' The row the controller opens the template for editing by, and the file it opens.
        Dim row = DocumentGroupValuesBO.GetRowByDocumentId(documentId)
        Assert.True(File.Exists(GALRIRIX.GARTARO.Reports.TemplatesFM.FullTemplateFileName(row.template, True)))
        Assert.Equal({documentId}, ActionDocumentBO.GetByAction(_procedureId, _actionId).ActionDocument.Select(Function(r) r.document_id))

        ProcedureJobTests.ClosingWindows(Sub() SectionNavigator.Instance.ShowDetailWindow())
        Dim list = Application.OpenForms.OfType(Of TemplateListForm)().Single()
        Try
            Dim grid = list.Controls.Find("BaseXceedListControl1", True).OfType(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)().Single().Grid
            Dim rows = Function() grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Where(Function(r) r.Cells("documentname").Value.ToString().StartsWith(name)).ToList()
            grid.CurrentRow = rows().Single()
            Assert.True(list.Controller.EnabledCommand(TemplateActions.ActionNames.EditTemplate))
            Assert.True(list.Controller.EnabledCommand(TemplateActions.ActionNames.DeleteTemplate))
            ProcedureJobTests.ClosingWindows(Sub() list.Controller.DoCommand(TemplateActions.ActionNames.CloneTemplate),
                                             Sub(f) If TypeOf f Is TemplateDocumentForm Then Fill(f, name & " копия"))
            Dim clone = DocumentBO.GetByName(name & " копия").Document.Single()
            Assert.True(clone.custom)
            Assert.NotEqual(TemplateFile(documentId), TemplateFile(clone.document_id))
            Assert.True(File.Exists(TemplateFile(clone.document_id)))
            Assert.Equal(2, rows().Count)

            Dim cloneFile = TemplateFile(clone.document_id)
            grid.CurrentRow = rows().Single(Function(r) r.Cells("documentname").Value.ToString().EndsWith("копия"))
            ProcedureJobTests.ClosingWindows(Sub() list.Controller.DoCommand(TemplateActions.ActionNames.DeleteTemplate), Sub(box) box.DialogResult = DialogResult.Yes)
            Assert.Empty(DocumentBO.GetByName(name & " копия").Document)
            Assert.False(File.Exists(cloneFile))
            Assert.Single(rows())

            grid.CurrentRow = rows().Single()
            ProcedureJobTests.ClosingWindows(Sub() list.Controller.DoCommand(TemplateActions.ActionNames.TemplateProperties),
                                             Sub(f) If TypeOf f Is TemplateDocumentForm Then Fill(f, name & " (письмо)"))
            Assert.Equal(name & " (письмо)", DocumentBO.GetNameById(documentId))
            Assert.Equal(name & " (письмо)", rows().Single().Cells("documentname").Value)
        Finally
            list.Close()
        End Try
    End Sub

    ' A document of the action generated from the user's template: the merge field written into the
    ' template's file is filled with the debtor's name.
    <Fact>
    Public Sub DocumentIsGeneratedFromTheCustomTemplate()
        Dim documentId = MakeTemplate("Письмо " & _actionId.ToString("N"))
        File.WriteAllText(TemplateFile(documentId), "<html><body><p>Должник: " &
            "<!--[if supportFields]><span style='mso-element:field-begin'></span> MERGEFIELD ПАУ.ПРЕДПРИЯТИЕ.Наименование \* MERGEFORMAT <span style='mso-element:field-separator'></span><![endif]-->" &
            "«Должник»<!--[if supportFields]><span style='mso-element:field-end'></span><![endif]--></p></body></html>")
        DataAccess.Execute("INSERT INTO Params (param_id, name, datasource, dataname, type, visible) SELECT @p0, 'Наименование должника', 'Deptor', 'name', 1, TRUE " &
                           "WHERE NOT EXISTS (SELECT 1 FROM Params WHERE param_id = @p0)", Nothing, Util.ConvertLongToGuid(28))
        GALRIRIX.ReportLib.Config.TheInstance.AppPrefix = "ПАУ" ' as StartupModule.InitReportLib sets them
        GALRIRIX.ReportLib.Config.TheInstance.TplCustomDir = Settings.Instance.UserTemplateFolder
        GALRIRIX.ReportLib.Config.TheInstance.TmpDir = Settings.Instance.TempFolder
        GALRIRIX.GARTARO.Reports.Documents.TheInstance.Init()
        Dim generator As New GALRIRIX.GARTARO.Reports.DocumentGenerator(documentId, _manProcId, _managerId, _procedureId, _deptorId, _actionId, Guid.Empty, False, False)
        generator.PrepareParameters(documentId)
        Dim cache As New InternalDS()
        cache.Merge(generator.Params)
        Dim archiveId = GALRIRIX.GARTARO.Reports.BO.GenerationBO.GenerateDocument(_actionId, documentId, generator, Date.Today, cache.Props, False, Guid.Empty, "", False, "")
        Dim archived = DataAccess.Fill(New DataTable(), "SELECT * FROM DocumentArchive WHERE row_id = @p0", Nothing, archiveId).Rows.Cast(Of DataRow)().Single()
        Dim content = Text.Encoding.UTF8.GetString(ZippedData.Extract(CType(archived("document"), Byte())))
        Assert.Contains("Должник: ООО Должник " & _deptorId.ToString("N"), Net.WebUtility.HtmlDecode(content))
    End Sub

    ' "Создать мероприятие" in one procedure: its action with a deadline gets its task in the
    ' scheduler; the work plan ("Печать плана работ", printed from the section's rows) of another
    ' procedure of the same type doesn't list it.
    <Fact>
    Public Sub CustomActionStaysInItsProcedure()
        Dim otherDeptor = Guid.NewGuid()
        Dim otherManProc = NewProcedure(otherDeptor)
        Dim deadline = Date.Today.AddDays(20)
        Dim name = "Своё мероприятие " & otherDeptor.ToString("N")
        ' ActionController.CreateAction's dialog.
        Using dialog As New ProcedureAddDocument("ActionSection", _procedureId, otherDeptor, Guid.Empty, True)
            ProcedureJobTests.ClosingWindows(Sub() dialog.ShowDialog(),
                                             Sub(f)
                                                 If f Is dialog Then
                                                     Dim picker = f.Controls.OfType(Of DateTimePicker)().Single()
                                                     picker.Checked = True
                                                     picker.Value = deadline
                                                     Fill(f, name)
                                                 End If
                                             End Sub)
        End Using
        Dim plan = Function(manProcId As Guid) As String
                       Dim folder = Settings.Instance.TempFolder
                       Dim before = Directory.GetFiles(folder, "ActionPlan_*.html")
                       ProcedureJobTests.ClosingWindows(Sub() GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintActionPlan(ViewDocumentsBO.GetByManProcId(manProcId, ActionGridViewState.AddTemplateRowName).ViewDocuments))
                       Return File.ReadAllText(Directory.GetFiles(folder, "ActionPlan_*.html").Except(before).Single())
                   End Function
        Dim otherPlan = plan(otherManProc)
        Assert.Contains("Провести инвентаризацию имущества", otherPlan)
        Assert.Contains(name, otherPlan)
        Assert.Contains(deadline.ToString("dd.MM.yyyy"), otherPlan)
        Dim ownPlan = plan(_manProcId)
        Assert.Contains("Провести инвентаризацию имущества", ownPlan)
        Assert.DoesNotContain(name, ownPlan)
        Dim actionId = ActionBO.GetByProcedureId(_procedureId, Nothing).Action.Single(Function(a) a.name = name).action_id
        Dim task = DataAccess.Fill(New DataTable(), "SELECT * FROM Appointments WHERE manproc_id = @p0 AND ref_id = @p1", Nothing, otherManProc, actionId).Rows.Cast(Of DataRow)().Single()
        Assert.Equal(deadline, CDate(task("appointment_date")))
    End Sub

    ' A task of the procedure deleted in the scheduler: the action log's "Фильтр", by the event
    ' "Удалена запись" and the procedure, lists its entry, with the task's description, with the begin
    ' date left empty or typed as the day before, and not with the next day typed.
    <Fact>
    Public Sub DeletedTaskIsFoundInTheLogByItsEvent()
        Dim appointmentId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Appointments (appointment_id, manproc_id, type, short_description, appointment_date) VALUES (@p0, @p1, 0, 'Собрание кредиторов', @p2)", Nothing, appointmentId, _manProcId, Date.Today)
        Using page As New Hashing.SchedulingPage()
            page.DeleteTask("{""id"":""" & appointmentId.ToString() & """}")
        End Using
        Dim view As New RegistryJobTests.MainView()
        view.State = New GartaroState(view)
        RegistryJobTests.Joined(Of MainMenuController)(view)
        Dim listed As New List(Of ActionLogInfo())
        CardJobTests.AsLoggedIn(Sub()
                                    Using log As New ActionLogForm()
                                        log.Show()
                                        log.cmbTypeAction.SelectedItem = "Удалена запись"
                                        log.cmbProcedure.SelectedItem = "ООО Должник " & _deptorId.ToString("N") & " КП"
                                        For Each typed In {"", Date.Today.AddDays(-1).ToString("dd.MM.yyyy"), Date.Today.AddDays(1).ToString("dd.MM.yyyy")}
                                            log.mtbDateBegin.Text = typed
                                            log.btnFilter.PerformClick()
                                            listed.Add(CType(log.DataGridView1.DataSource, BindingSource).Cast(Of ActionLogInfo)().ToArray())
                                        Next
                                    End Using
                                End Sub)
        For Each entries In listed.Take(2)
            Assert.Equal("Задача ""Собрание кредиторов"" удалена", entries.Single().Описание)
            Assert.Equal("Планирование", entries.Single().НазваниеРаздела)
        Next
        Assert.Empty(listed(2))
    End Sub

    ' A document printed through Word (ComBO.PrintHtmlWordDocument, without the printer dialog)
    ' reaches the default printer: the PDF printer scripts/printer.sh sets up writes it to ~/PDF.
    <Fact>
    Public Sub DocumentIsPrintedOnTheDefaultPrinter()
        Dim name = "letter" & _actionId.ToString("N")
        Dim html = Path.Combine(Path.GetTempPath(), name & ".html")
        File.WriteAllText(html, "<html><body><p>Уведомление кредитору</p></body></html>")
        Dim seen As New List(Of String)
        ProcedureJobTests.ClosingWindows(Sub() GALRIRIX.GARTARO.Reports.BO.ComBO.PrintHtmlWordDocument(html, Nothing, False), Sub(f) seen.Add(f.Text))
        Assert.Empty(seen)
        Dim folder = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        Dim printed As String() = {}
        For i = 1 To 40
            If Directory.Exists(folder) Then printed = Directory.GetFiles(folder, name & "*.pdf")
            If printed.Length > 0 Then Exit For
            Threading.Thread.Sleep(250)
        Next
        Assert.Single(printed)
        File.Delete(printed(0))
        File.Delete(html)
        File.Delete(Path.ChangeExtension(html, ".doc"))
    End Sub

    ' The menu's action templates (Service.ActionTemplate hands on to the navigator) show the
    ' actions of the chosen procedure's type, and open again once their window was closed.
    <Fact>
    Public Sub ActionTemplatesOpenAgainAfterClosing()
        Dim view = GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.View
        view.State = New GartaroState(view) With {.ProcedureID = _procedureId}
        For Each attempt In {1, 2}
            ProcedureJobTests.ClosingWindows(Sub() SectionNavigator.Instance.ShowListWindow())
            Dim window = Application.OpenForms.OfType(Of ProcedureTemplateForm)().Single()
            Assert.StartsWith("Инвентаризация", window.Controls.OfType(Of Control)().SelectMany(Function(c) c.Controls.OfType(Of TextBox)()).First().Text)
            window.Close()
        Next
    End Sub

End Class
