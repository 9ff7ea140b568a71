' Drives three windows against the test database: the template list, the estate item form with its
' sale control, and the postal registry card. The constructor inserts a procedure type, a manager,
' a debtor and an open ManagerProcedure, and since xUnit makes a new instance per test, each test
' gets fresh procedure ids. Each test adds its own rows, opens the window through
' ProcedureJobTests.ClosingWindows so that shown dialogs don't block the run, finds controls by
' name, and then checks the grid, the controls or the database. Rows turns the template grid into
' comparable strings.
Imports System.Windows.Forms
Imports CreditorClaims
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

' The jobs of windows that open now their resources ship: the template list, the estate item
' sold, the postal registry's card.
Public Class WindowJobTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly _manProcId As Guid = Guid.NewGuid()
    Private ReadOnly _procedureId As Guid = Guid.NewGuid()

    ''' <summary>
    ''' The ManagerProcedure row needs the procedure, manager and debtor inserted first, so their
    ''' order matters.
    ''' </summary>
    Public Sub New(ByVal fixture As DatabaseFixture)
        DataAccess.Execute("INSERT INTO ProcedureList (procedure_id, name) VALUES (@p0, @p1)", Nothing, _procedureId, "Процедура " & _procedureId.ToString("N"))
        Dim managerId = Guid.NewGuid(), deptorId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO Manager (manager_id, lastname, firstname, middlename, sex) VALUES (@p0, 'Сидоров', 'Олег', 'Ильич', TRUE)", Nothing, managerId)
        DataAccess.Execute("INSERT INTO Deptor (deptor_id, name, sex) VALUES (@p0, 'ООО Станкозавод', 0)", Nothing, deptorId)
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, manager_id, deptor_id, procedure_id, closed) VALUES (@p0, @p1, @p2, @p3, FALSE)", Nothing, _manProcId, managerId, deptorId, _procedureId)
    End Sub

    ''' <summary>
    ''' Searches nested controls for the grid; Single throws if there is none or more than one. Each
    ''' row becomes "name: status", so one string checks both cells.
    ''' </summary>
    Private Shared Function Rows(ByVal list As TemplateListForm) As IEnumerable(Of String)
        Dim grid = list.Controls.Find("BaseXceedListControl1", True).OfType(Of GALRIRIX.GARTARO.UIBase.BaseXceedListControl)().Single().Grid
        Return grid.DataRows.Cast(Of Xceed.Grid.DataRow)().Select(Function(r) r.Cells("documentname").Value.ToString() & ": " & r.Cells("status").Value.ToString())
    End Function

    ' The menu's document templates (MainMenuController's Service.FormTemplate command hands on
    ' to the navigator) open the template list on the user's own templates, each with the state of
    ' its file; a procedure chosen in the filter names the list and leaves that procedure's templates.
    <Fact>
    Public Sub TemplateListShowsTheProceduresTemplates()
        ' Only inventory gets linked to the procedure's action below; other stays unlinked, which
        ' lets the procedure filter tell the two apart.
        Dim actionId = Guid.NewGuid(), inventory = Guid.NewGuid(), other = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ActionList (action_id, procedure_id, name, priority) VALUES (@p0, @p1, 'Инвентаризация', 1)", Nothing, actionId, _procedureId)
        DataAccess.Execute("INSERT INTO Document (document_id, name, template, extend, onblank, custom) VALUES (@p0, 'Опись имущества', 'opis.doc', 'word', FALSE, FALSE), (@p1, 'Иной шаблон', 'other.doc', 'word', FALSE, FALSE)", Nothing, inventory, other)
        DataAccess.Execute("INSERT INTO ActionDocument (procedure_id, action_id, document_id, custom) VALUES (@p0, @p1, @p2, FALSE)", Nothing, _procedureId, actionId, inventory)
        Dim mine = "Мой шаблон " & _procedureId.ToString("N")
        ' Each of the three documents, the custom one included, gets a group row under a new group
        ' id.
        For Each document In {inventory, other, DocumentBO.InsertCustom(mine, "mine.doc")}
            DocumentGroupValuesBO.Insert(document, Guid.NewGuid())
        Next

        ProcedureJobTests.ClosingWindows(Sub() SectionNavigator.Instance.ShowDetailWindow())
        Dim list = Application.OpenForms.OfType(Of TemplateListForm)().Single()
        Try
            ' Before any filter, the list holds the user's own template with its status.
            Assert.Contains(mine & ": error", Rows(list))
            ' The filter command is the prefix followed by the procedure's Guid; it goes through
            ' ClosingWindows in case it opens a window.
            ProcedureJobTests.ClosingWindows(Sub() list.Controller.DoCommand(ProcedureFilters.ProcedurePrefix & _procedureId.ToString()))
            Assert.Equal("Список шаблонов – фильтр: «Процедура " & _procedureId.ToString("N") & "»", list.Text)
            ' Assert.Equal on the whole sequence also fails on extra rows, so both the unlinked
            ' and the custom template must have dropped out.
            Assert.Equal({"Опись имущества: error"}, Rows(list))
        Finally
            list.Close()
        End Try
    End Sub

    ' An estate item sold opens with its sale (price, date, contract) and the link to the income of
    ' the sale; un-sold with the deletion confirmed, the income is deleted and the link goes.
    <Fact>
    Public Sub SoldItemsIncomeGoesWhenUnsold()
        Dim groupId = Guid.NewGuid(), accountId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ItemGroup (group_id, name, group_type, manproc_id, kind) VALUES (@p0, 'Оборудование', 1, @p1, 0)", Nothing, groupId, _manProcId)
        Dim items As New ItemListDS()
        Dim item = ItemListBO.NewItemListRow(items)
        item.manproc_id = _manProcId
        item.group_id = groupId
        item.item_number = 1
        item.name = "Станок"
        item.item_sold = True
        item.price_sold = 250000
        item.date_sold = New Date(2025, 4, 2)
        item.sold_contract_number = "ДКП-7"
        items.ItemList.AddItemListRow(item)
        ItemListBO.Create(items)
        DataAccess.Execute("INSERT INTO Account (account_id, manproc_id, account_name, account_group) VALUES (@p0, @p1, 'Основной', 1)", Nothing, accountId, _manProcId)
        ' The transaction's sale_item_id points at the item; this is the income the form links to
        ' and that un-selling removes.
        DataAccess.Execute("INSERT INTO AccountTransaction (transaction_id, account_id, transaction_type, transaction_date, amount, sale_item_id) VALUES (@p0, @p1, 1, @p2, 250000, @p3)",
                           Nothing, Guid.NewGuid(), accountId, New Date(2025, 4, 3), item.item_id)
        Using form As New ItemEditForm(item.item_id, Guid.Empty, _manProcId)
            ProcedureJobTests.ClosingWindows(Sub() form.Show())
            Dim sold = form.Controls.Find("ItemSold1", True).OfType(Of ItemSoldControl)().Single()
            ' The three values are packed into Object arrays (hence CObj on the Boolean) so one
            ' assertion checks date, contract and link visibility.
            Assert.Equal({New Date(2025, 4, 2).ToShortDateString(), "ДКП-7", True}, {sold.SoldDate, sold.SoldContractNumber, CObj(sold.Controls.Find("lnkIncome", True).Single().Visible)})
            ' StartsWith accepts 250000 however the control formats it, with or without digit
            ' grouping or decimals.
            Assert.StartsWith("250", sold.PriceSold)
            Dim soldBox = form.Controls.Find("cbItemSold", True).OfType(Of CheckBox)().Single()
            ' Unchecking the box raises the confirmation; the handler answers Yes to the window
            ' ClosingWindows hands it.
            ProcedureJobTests.ClosingWindows(Sub() soldBox.Checked = False, Sub(box) box.DialogResult = DialogResult.Yes)
            ' The deletion is checked in the database first, then the link's visibility on the
            ' still-open control.
            Assert.Empty(AccountTransactionBO.GetRecordForItemId(item.item_id).AccountTransaction)
            Assert.False(sold.Controls.Find("lnkIncome", True).Single().Visible)
        End Using
    End Sub

    ' A postal registry edited in its card: OK saves its number, name, sending date and notes. (The
    ' change log stays off: it reads the licence's terms, which come only past the licence check.)
    <Fact>
    Public Sub PostalRegistryIsSavedFromItsCard()
        Dim registryId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO MailRegistry (registry_id, manproc_id, registry_number, registry_name, notes, no_return, type_envelope, type_payment, type_notification, russian_post_id, russian_post_batch_amount, russian_post_batch_name) " &
                           "VALUES (@p0, @p1, '1', 'Реестр', '', 0, '', 'stamp', 'simple_notice', '', 0, '')", Nothing, registryId, _manProcId)
        ' ASaveLog is shared program settings: the old value is kept and restored in Finally, so
        ' later tests see it unchanged even if the card throws.
        Dim saveLog = GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog
        GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog = False
        Try
            Using card As New MailIn.MailRegistryPropsForm(_manProcId, registryId, Guid.Empty, False, False)
                ProcedureJobTests.ClosingWindows(Sub() card.Show())
                card.Controls.Find("txtRegistryNumber", True).Single().Text = "7/2025"
                card.Controls.Find("txtDocumentName", True).Single().Text = "Реестр заказных писем"
                ' Typed in the current culture's short date format so the masked box reads it back
                ' as the same day.
                card.Controls.Find("mtbSendDate", True).Single().Text = New Date(2025, 5, 6).ToShortDateString()
                card.Controls.Find("txtNotes", True).Single().Text = "Кредиторам"
                ProcedureJobTests.ClosingWindows(Sub() CType(card.Controls.Find("btnOk", True).Single(), Button).PerformClick())
            End Using
        Finally
            GALRIRIX.GARTARO.Common.Settings.Instance.ASaveLog = saveLog
        End Try
        ' Read back from the database rather than the card, so the check covers what OK actually
        ' saved.
        Dim saved = GALRIRIX.GARTARO.Data.BO.Mail.MailRegistryBO.GetById(_manProcId, registryId).MailRegistry.Single()
        Assert.Equal({"7/2025", "Реестр заказных писем", "Кредиторам"}, {saved.registry_number, saved.registry_name, saved.notes})
        Assert.Equal(New Date(2025, 5, 6), saved.send_date)
    End Sub

End Class
