''' <summary>The personal property, the property list, the debtor's accounts, the categories, the financial analysis and the budget.</summary>
Public Class EstateListsTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' A procedure of the debtor and of the procedure type, as its manproc_id.
    Private Shared Function NewProcedure(ByVal deptorId As Guid, ByVal procedureId As Guid) As Guid
        ' Writes the ManagerProcedure row straight through SQL. The values bind to @p0, @p1 and
        ' @p2 in the order they follow the Nothing argument.
        Dim manprocId = Guid.NewGuid()
        DataAccess.Execute("INSERT INTO ManagerProcedure (manproc_id, deptor_id, procedure_id) VALUES (@p0, @p1, @p2)", Nothing, manprocId, deptorId, procedureId)
        Return manprocId
    End Function

    <Fact>
    Public Sub PersonalItemsOfAProcedureAreSavedAndDeleted()
        Dim manprocId = Guid.NewGuid()
        Dim ds As New PersonalItemDS()
        For Each json In {"{""name"":""Автомобиль""}", "{""name"":""Квартира""}"}
            ' NewPersonalItemRow takes the procedure id, so each item is tied to the procedure
            ' before its json text is set.
            Dim item = PersonalItemBO.NewPersonalItemRow(ds, manprocId)
            item.json = json
            ds.PersonalItem.AddPersonalItemRow(item)
        Next
        PersonalItemBO.Create(ds)

        Assert.Equal(2, PersonalItemBO.GetByManProcId(manprocId).PersonalItem.Count)
        ' Deleting by the first item's id leaves only the second item, whose json comes back
        ' unchanged.
        PersonalItemBO.Delete(ds.PersonalItem(0).item_id)
        Assert.Equal("{""name"":""Квартира""}", PersonalItemBO.GetByManProcId(manprocId).PersonalItem.Single().json)
    End Sub

    ' The financial analysis lists the procedure's property in its order, narrowed by the filter's parameters.
    <Fact>
    Public Sub PropertyListIsNarrowedByTheFiltersParameters()
        Dim manprocId = Guid.NewGuid()
        ' Rows are inserted out of number order (2, 1, 3), so the first check shows that the list
        ' is sorted by PropNumber and not by insertion order.
        For Each prop In {New Object() {2, "Склад", 500.0}, New Object() {1, "Станок", 80.0}, New Object() {3, "Офис", 900.0}}
            DataAccess.Execute("INSERT INTO DeptorsProperty (ID, manproc_id, PropNumber, PropName, PropPriceBalance) VALUES (@p0, @p1, @p2, @p3, @p4)",
                               Nothing, Guid.NewGuid(), manprocId, prop(0), prop(1), prop(2))
        Next

        Assert.Equal({"Станок", "Склад", "Офис"}, DeptorsPropertyBO.GetByFilter(manprocId, "", New ArrayList()).DeptorsProperty.Select(Function(p) p.PropName))
        ' The condition text is applied to the procedure's rows, with its value taken from the
        ' list. Prices 500 and 900 pass ≥ 100 and 80 does not, and the number order is kept.
        Assert.Equal({"Склад", "Офис"}, DeptorsPropertyBO.GetByFilter(manprocId, "PropPriceBalance >= @p1", New ArrayList From {100.0}).DeptorsProperty.Select(Function(p) p.PropName))
    End Sub

    ' The procedure has a main account only while an active account of its debtor is open; the account carries its bank's name.
    <Fact>
    Public Sub MainAccountIsAnOpenActiveAccountOfTheDebtor()
        Dim deptorId = Guid.NewGuid()
        Dim manprocId = NewProcedure(deptorId, Guid.NewGuid())
        Dim banks As New ContactDS()
        ' A contact row serves as the bank. Its lastname is what the account later shows as
        ' bank_fullname and in the info's банк property.
        banks.Contact.AddContactRow(ContactBO.NewContactRow(banks))
        banks.Contact(banks.Contact.Count - 1).lastname = "ПАО Сбербанк"
        Dim bankId = ContactBO.Create(banks)
        Dim ds As New DeptorAccountDS()
        Dim account = DeptorAccountBO.NewDeptorAccountRow(ds)
        account.deptor_id = deptorId
        account.account = "40702810000000000001"
        account.account_contact_id = bankId
        account.is_active = True
        ds.DeptorAccount.AddDeptorAccountRow(account)
        DeptorAccountBO.Create(ds)

        Assert.True(DeptorAccountBO.HasMainDeptorAccount(manprocId))
        Assert.Equal("ПАО Сбербанк", DeptorAccountBO.GetByDeptorId(deptorId).DeptorAccount.Single().bank_fullname)
        ' GetDebtorAccountsInfo returns objects that are read here by late binding through their
        ' property named банк.
        Assert.Equal("ПАО Сбербанк", CStr(CallByName(DeptorAccountBO.GetDebtorAccountsInfo(deptorId).Single(), "банк", CallType.Get)))
        ' Closing the account, while is_active stays set, is enough to drop the main account and
        ' to empty both the open list and the info list.
        account.is_close = True
        DeptorAccountBO.UpdateAll(ds)
        Assert.False(DeptorAccountBO.HasMainDeptorAccount(manprocId))
        Assert.Empty(DeptorAccountBO.GetByDeptorIdOpen(deptorId).DeptorAccount)
        Assert.Empty(DeptorAccountBO.GetDebtorAccountsInfo(deptorId))
    End Sub

    ' An object's bidding stage: written off before excluded before sold before missing; one at hand is
    ' prepared for bidding only when it is on the balance sheet.
    <Fact>
    Public Sub BiddingStageFollowsTheObjectsState()
        ' Reading the six cases: a set fifth flag gives WrittenOff even when the first two are
        ' set. Otherwise a set first flag gives Excluded, and then a set second flag gives Sold.
        ' With the first three flags clear the item is NotAvailable. With only the third of those
        ' set, the fourth flag chooses Preparation over NotOnBalance.
        Assert.Equal(GARTARO.Domain.BiddingItemStages.WrittenOff, ItemListBO.GetBiddingStageByItemState(True, True, False, True, True))
        Assert.Equal(GARTARO.Domain.BiddingItemStages.Excluded, ItemListBO.GetBiddingStageByItemState(True, True, False, True, False))
        Assert.Equal(GARTARO.Domain.BiddingItemStages.Sold, ItemListBO.GetBiddingStageByItemState(False, True, False, True, False))
        Assert.Equal(GARTARO.Domain.BiddingItemStages.NotAvailable, ItemListBO.GetBiddingStageByItemState(False, False, False, True, False))
        Assert.Equal(GARTARO.Domain.BiddingItemStages.Preparation, ItemListBO.GetBiddingStageByItemState(False, False, True, True, False))
        Assert.Equal(GARTARO.Domain.BiddingItemStages.NotOnBalance, ItemListBO.GetBiddingStageByItemState(False, False, True, False, False))
    End Sub

    ' A category is added once per name and type, renamed and deleted.
    <Fact>
    Public Sub CategoryIsAddedOncePerNameAndType()
        ' A unique suffix keeps the name from matching categories left in the shared database by
        ' other runs.
        Dim name = "Услуги связи " & Guid.NewGuid().ToString("N")
        Dim id = AccountCategoryBO.Create(name, "E")
        Assert.Equal(id, AccountCategoryBO.Create(name, "E"))
        Assert.NotEqual(id, AccountCategoryBO.Create(name, "I"))

        AccountCategoryBO.Update(id, name & " и интернет")
        Assert.Contains(AccountCategoryBO.GetByType("E").AccountCategory, Function(c) c.category_id = id AndAlso c.category_name = name & " и интернет")
        AccountCategoryBO.Delete(id)
        Assert.DoesNotContain(AccountCategoryBO.GetByType("E").AccountCategory, Function(c) c.category_id = id)
    End Sub

    ' An imported analysis takes its period from the list; the figures of the latest analysis are the
    ' active ones and go with it; a missing date's figures are the mean of its neighbours.
    <Fact>
    Public Sub LatestAnalysisGivesTheActiveFiguresAndTakesThemAlongWhenDeleted()
        Dim manprocId = Guid.NewGuid()
        Dim analyses As New FinanalizDS()
        Dim figures As New FinanalizDataDS()
        ' Each analysis gets one figure row whose b110 is its month times 100, so the earlier
        ' analysis holds 100 and the later one 200.
        For Each created In {New Date(2024, 1, 10), New Date(2024, 2, 10)}
            Dim analysis = analyses.Finanaliz.NewFinanalizRow()
            analysis.finanaliz_id = Guid.NewGuid()
            analysis.manproc_id = manprocId
            analysis.date_created = created
            analyses.Finanaliz.AddFinanalizRow(analysis)
            Dim figure = figures.FinanalizData.NewFinanalizDataRow()
            figure.data_id = Guid.NewGuid()
            figure.finanaliz_id = analysis.finanaliz_id
            figure.date_pick = New Date(2023, 12, 31)
            figure.b110 = created.Month * 100.0
            figures.FinanalizData.AddFinanalizDataRow(figure)
        Next
        ' The test expects the list's first date as the first analysis's date_start and no
        ' date_start on the second.
        FinanalizBO.Create(analyses, New ArrayList From {New Date(2021, 1, 1), New Date(2023, 12, 31)})
        FinanalizDataBO.Create(figures)

        Assert.Equal(New Date(2021, 1, 1), FinanalizBO.GetList(manprocId).Finanaliz(0).date_start)
        Assert.True(FinanalizBO.GetList(manprocId).Finanaliz(1).IsNull("date_start"))
        ' The active figures belong to the latest analysis, so 200. Deleting that analysis makes
        ' the earlier one active and removes its figures too, so Single still finds one row, with
        ' 100.
        Assert.Equal(200.0, FinanalizDataBO.GetActive(manprocId).FinanalizData.Single().b110)
        FinanalizBO.Delete(analyses.Finanaliz(1).finanaliz_id)
        Assert.Equal(100.0, FinanalizDataBO.GetActive(manprocId).FinanalizData.Single().b110)

        Dim nb As New FInanalizDataNbDS()
        For Each value In {10.0, 0.0, 30.0}
            Dim row = nb.FinanalizDataNb.NewFinanalizDataNbRow()
            row.data_id = Guid.NewGuid()
            row.b110 = value
            nb.FinanalizDataNb.AddFinanalizDataNbRow(row)
        Next
        ' The row at index 1 takes the mean of its neighbours: (10 + 30) / 2 = 20.
        FinanalizDataBO.InterpolateRowData(nb, 1)
        Assert.Equal(20.0, nb.FinanalizDataNb(1).b110)
    End Sub

    ' The budget shows its lines and, when asked, the procedure type's other lines as empty ones;
    ' a category tied to a line names it when it is to be deleted.
    <Fact>
    Public Sub BudgetAddsTheMissingLinesOfItsProcedureType()
        Dim procedureTypeId = Guid.NewGuid()
        Dim manprocId = NewProcedure(Guid.NewGuid(), procedureTypeId)
        Dim salary = Guid.NewGuid(), publications = Guid.NewGuid()
        ' The line types hang under the procedure type through parent_id, bound to @p2, and are
        ' ordered by sort_order. Only the salary line gets a stored BudgetItem, of 5000.
        DataAccess.Execute("INSERT INTO BudgetItemType (itemtype_id, parent_id, name, is_total, sort_order) VALUES (@p0, @p2, 'Оплата труда', FALSE, 1), (@p1, @p2, 'Публикации', FALSE, 2)",
                           Nothing, salary, publications, procedureTypeId)
        Dim budgets As New BudgetDS()
        Dim budget = BudgetBO.NewBudgetRow(budgets)
        budget.manproc_id = manprocId
        budgets.Budget.AddBudgetRow(budget)
        DataAccess.Update(budgets.Budget)
        DataAccess.Execute("INSERT INTO BudgetItem (budgetitem_id, budget_id, itemtype_id, projected_expense) VALUES (@p0, @p1, @p2, 5000)", Nothing, Guid.NewGuid(), budget.budget_id, salary)

        Assert.Equal(budget.budget_id, BudgetBO.GetByManProcId(manprocId).Budget.Single().budget_id)
        ' Without the flag, only stored lines come back. With it, the type's missing Публикации
        ' line is added after salary in sort order, with projected_expense 0.
        Assert.Equal({"Оплата труда"}, BudgetItemBO.GetByBudgetId(budget.budget_id, False).BudgetItem.Select(Function(i) i._name))
        Dim lines = BudgetItemBO.GetByBudgetId(budget.budget_id, True).BudgetItem
        Assert.Equal({"Оплата труда", "Публикации"}, lines.Select(Function(i) i._name))
        Assert.Equal({5000.0, 0.0}, lines.Select(Function(i) i.projected_expense))
        ' GetEmptyItemBudget builds one line for each of the procedure type's two line types.
        Assert.Equal(2, BudgetItemBO.GetEmptyItemBudget(procedureTypeId).BudgetItem.Count)

        Dim categoryId = AccountCategoryBO.Create("Публикации " & Guid.NewGuid().ToString("N"), "E")
        ' Tying the category to the Публикации line type makes GetMessageForDel name that line
        ' when the category is to be deleted.
        DataAccess.Execute("INSERT INTO BudgetSettings (settings_id, itemtype_id, category_id) VALUES (@p0, @p1, @p2)", Nothing, Guid.NewGuid(), publications, categoryId)
        Assert.Equal("Публикации", BudgetSettingsBO.GetMessageForDel(BudgetSettingsBO.GetByCategoryID(categoryId)))
    End Sub

End Class
