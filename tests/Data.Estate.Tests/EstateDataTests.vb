' Holds the fixture that opens the shared database connection and two tests of a procedure's
' property items and account balance. DatabaseFixture stores an open PostgreSQL connection in the
' global DBCommon.g_Connection, which the tests rely on. Each test then works under a new
' procedure id, so rows left by earlier runs do not change its sums and counts.
Imports Npgsql

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class DatabaseFixture
    Public Sub New()
        ' Opens a connection only when none is held or the held one is not open, so test classes
        ' sharing the fixture reuse one open connection.
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

Public Class EstateDataTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    <Fact>
    Public Sub ItemsOfAGroupAreNumberedSoldAndTheirBalanceSummed()
        Dim manprocId = Guid.NewGuid()
        Dim groups As New ItemGroupDS()
        Dim group = ItemGroupBO.NewItemGroupRow(groups)
        group.name = "Транспорт"
        group.manproc_id = manprocId
        groups.ItemGroup.AddItemGroupRow(group)
        ItemGroupBO.Create(groups)

        Dim items As New ItemListDS()
        For Each price In {100000.0, 50000.0}
            Dim item = ItemListBO.NewItemListRow(items)
            item.manproc_id = manprocId
            item.group_id = group.group_id
            item.name = "Автомобиль"
            ' Numbers continue from the procedure's last saved number plus the rows already added
            ' to this unsaved table. For a new procedure GetLastNumber gives 0, so the two items
            ' get 1 and 2, and afterwards it gives 2.
            item.item_number = CShort(ItemListBO.GetLastNumber(manprocId) + 1 + items.ItemList.Count)
            item.price_balance = price
            items.ItemList.AddItemListRow(item)
        Next
        ItemListBO.Create(items)

        ' The item is reloaded by its id and saved through Update, which marks it sold at 120000.
        Dim first = ItemListBO.GetById(items.ItemList(0).item_id)
        first.ItemList(0).item_sold = True
        first.ItemList(0).price_sold = 120000.0
        ItemListBO.Update(first)

        Dim inGroup = ItemListBO.GetByGroup(manprocId, group.group_id)
        Assert.Equal(2, inGroup.ItemList.Count)
        Assert.Equal("Транспорт", inGroup.ItemList(0).g_name)
        Assert.True(inGroup.ItemList.First(Function(i) i.item_number = 1).item_sold)
        Assert.Equal(2L, ItemListBO.GetLastNumber(manprocId))
        ' The balance price sums price_balance over both items, 100000 + 50000, so the sold item
        ' still counts.
        Assert.Equal(150000.0, ItemListBO.GetBalancePrice(manprocId))
    End Sub

    <Fact>
    Public Sub AccountRestIsItsStartBalanceWithIncomesLessOutcomes()
        Dim manprocId = Guid.NewGuid()
        Dim ds As New AccountDS()
        Dim account = AccountBO.NewAccountRow(ds)
        account.manproc_id = manprocId
        account.account_name = "Основной счёт"
        ds.Account.AddAccountRow(account)
        ' The second argument is the account's starting balance, here 1000.
        AccountBO.Create(ds, 1000D)

        Dim income = AccountTransactionBO.NewAccountTransactionRow(ds)
        income.account_id = account.account_id
        income.transaction_type = 1
        income.transaction_date = New Date(2024, 1, 10)
        income.amount = 5000D
        ds.AccountTransaction.AddAccountTransactionRow(income)
        Dim outcome = AccountTransactionBO.NewAccountTransactionRow(ds)
        outcome.account_id = account.account_id
        outcome.transaction_type = 2
        outcome.transaction_date = New Date(2024, 2, 10)
        outcome.amount = -1500D
        ds.AccountTransaction.AddAccountTransactionRow(outcome)
        AccountTransactionBO.Update(ds)

        ' Rest = 1000 start + 5000 income − 1500 outcome = 4500. Using Date.MaxValue.Date as the
        ' cutoff includes every transaction.
        Assert.Equal(4500D, AccountBO.CalculateRestAmount(account.account_id, Date.MaxValue.Date))
        ' The outcome report shows the stored −1500 as a positive amount.
        Assert.Equal(1500D, AccountTransactionBO.GetOutcome(manprocId).AccountingOutcome.Single().amount)
        Assert.True(AccountTransactionBO.CheckAccountTransactionsByAccountId(account.account_id))
    End Sub

End Class
