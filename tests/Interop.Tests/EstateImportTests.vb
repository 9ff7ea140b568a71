' Three test classes share one database fixture. DatabaseFixture puts an open PostgreSQL
' connection into the shared DBCommon.g_Connection, and each class receives it through
' IClassFixture, so the connection is open before any test body runs. EstateImportTests writes a
' two-asset inventory workbook with NPOI, runs ImportController over it into a fresh item group,
' and reads the items back by procedure and group. ProcedureImportTests exports a procedure to an
' XML file and imports it under a new manager, and also drives ImportProcedure's contact matching
' directly. Fresh GUIDs and random marks keep rows and files from earlier runs out of each test's
' lookups.
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.KmImport
Imports NPOI.HSSF.UserModel
Imports Npgsql

''' <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
Public Class DatabaseFixture
    Public Sub New()
        ' g_Connection is shared static state, so a connection another fixture left open is kept;
        ' a new one is opened only when none exists or the existing one is not in the Open state.
        If DBCommon.g_Connection Is Nothing OrElse DBCommon.g_Connection.State <> ConnectionState.Open Then
            Dim conn As New NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro")
            conn.Open()
            DBCommon.g_Connection = conn
        End If
    End Sub
End Class

''' <summary>The estate list imported from an inventory workbook (form ИНВ-1) into the database.</summary>
Public Class EstateImportTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ''' <summary>
    ''' Row and column are 1-based, as the sheet shows them, while NPOI counts from 0; hence the -1.
    ''' GetRow returns Nothing for a row not created yet, and If then falls back to CreateRow, so
    ''' several cells can go into one row.
    ''' </summary>
    Private Shared Sub SetCell(sheet As NPOI.SS.UserModel.ISheet, row As Integer, column As Integer, text As String)
        Dim r = If(sheet.GetRow(row - 1), sheet.CreateRow(row - 1))
        r.CreateCell(column - 1).SetCellValue(text)
    End Sub

    ''' <summary>An inventory of fixed assets (OKUD 0317001) with its column-number row and two assets.</summary>
    Private Shared Function WriteInventory() As String
        ' Layout: the title is in row 1, the form code in row 5, the column-number row is row 10
        ' (1, 2, 3, 14 in columns 1, 7, 32, 137), and the assets are in rows 11 and 12. The values
        ' the tests expect back sit in column 7 (name), 72 (inventory number), 62 (year) and 129
        ' (15000 for the first asset).
        Dim book As New HSSFWorkbook()
        Dim sheet = book.CreateSheet("ИНВ-1")
        SetCell(sheet, 1, 1, "Унифицированная форма № ИНВ-1")
        SetCell(sheet, 5, 119, "0317001")
        SetCell(sheet, 10, 1, "1") : SetCell(sheet, 10, 7, "2") : SetCell(sheet, 10, 32, "3") : SetCell(sheet, 10, 137, "14")
        SetCell(sheet, 11, 1, "1") : SetCell(sheet, 11, 7, "Станок токарный") : SetCell(sheet, 11, 72, "000123")
        SetCell(sheet, 11, 62, "1998") : SetCell(sheet, 11, 102, "1") : SetCell(sheet, 11, 121, "1") : SetCell(sheet, 11, 129, "15000")
        SetCell(sheet, 12, 1, "2") : SetCell(sheet, 12, 7, "Кран мостовой") : SetCell(sheet, 12, 72, "000124")
        SetCell(sheet, 12, 102, "1") : SetCell(sheet, 12, 121, "1") : SetCell(sheet, 12, 129, "80000")
        ' The GUID in "N" form (32 hex digits, no dashes) gives each call its own temp file, so
        ' tests never share a workbook path.
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xls")
        Using stream As New FileStream(file, FileMode.Create)
            ' The Using block closes the stream before the path is returned, so the importer finds
            ' a complete file.
            book.Write(stream)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Friend Shared so that the 1C import tests can reuse it. The row must be in the table before
    ''' Create stores it, and the returned row's group_id is what the tests filter items by.
    ''' </summary>
    Friend Shared Function NewGroup(ByVal manprocId As Guid) As ItemGroupDS.ItemGroupRow
        Dim groups As New ItemGroupDS()
        Dim group = ItemGroupBO.NewItemGroupRow(groups)
        group.name = "Основные средства"
        group.manproc_id = manprocId
        groups.ItemGroup.AddItemGroupRow(group)
        ItemGroupBO.Create(groups)
        Return group
    End Function

    <Fact>
    Public Sub FixedAssetsOfAnInventoryWorkbookAreNumberedIntoTheChosenGroup()
        ' A fresh procedure id means GetByGroup and GetList see only this test's items.
        Dim manprocId = Guid.NewGuid()
        Dim group = NewGroup(manprocId)

        Using controller As New ImportController(manprocId)
            controller.StartImportAndJoin(WriteInventory(), typeKM.OS, group)
        End Using

        ' Ordering by item_number makes the result follow the numbering, not the store's row
        ' order; the first asset must get 1 and the second 2, in sheet order.
        Dim items = ItemListBO.GetByGroup(manprocId, group.group_id).ItemList.OrderBy(Function(i) i.item_number).ToList()
        Assert.Equal({"Станок токарный", "Кран мостовой"}, items.Select(Function(i) i.name))
        ' The S suffix makes Short literals, matching the type of item_number; made_year is
        ' compared the same way.
        Assert.Equal({1S, 2S}, items.Select(Function(i) i.item_number))
        Assert.Equal("000123", items(0).inventory_number)
        Assert.Equal(15000.0, items(0).price_balance)
        Assert.Equal(1998S, items(0).made_year)
        Assert.True(items(0).at_balance)
    End Sub

    <Fact>
    Public Sub AnAssetWhoseInventoryNumberIsAlreadyInTheEstateIsNotAddedAgain()
        Dim manprocId = Guid.NewGuid()
        Dim group = NewGroup(manprocId)
        ' Both imports use the same file into the same group, so the second run meets the
        ' inventory numbers already stored.
        Dim file = WriteInventory()

        Using controller As New ImportController(manprocId)
            controller.StartImportAndJoin(file, typeKM.OS, group)
        End Using
        Dim log As String
        Using controller As New ImportController(manprocId)
            controller.StartImportAndJoin(file, typeKM.OS, group)
            ' The log is read while the controller is still alive, because its path comes from the
            ' controller.
            log = IO.File.ReadAllText(controller.LogFileName)
        End Using

        ' Still two items: the second import added none.
        Assert.Equal(2, ItemListBO.GetList(manprocId).ItemList.Count)
        ' The missing space before "уже" is part of the expected text, so the assertion must match
        ' it exactly.
        Assert.Contains("'Кран мостовой' инв.№ 000124уже существует.", log)
        Assert.Contains("Количество добавленых объектов основных средств: 0", log)
    End Sub
End Class

''' <summary>
''' A procedure passed to another manager: written by ProcedureExport and read in by ImportProcedure,
''' each as its form («Экспорт процедуры», «Импорт процедуры») runs it, with «Доходы и расходы» chosen.
''' </summary>
Public Class ProcedureImportTests
    Implements IClassFixture(Of DatabaseFixture)

    Public Sub New(ByVal fixture As DatabaseFixture)
    End Sub

    ' The incomes and the debtor's account each came to, one string a row.
    Private Shared Function Movements(ByVal manprocId As Guid) As String()
        ' Only incomes (transaction_type = 1) of the procedure's accounts are selected. The LEFT
        ' JOIN keeps an income that has no debtor account, and ORDER BY 1 sorts by amount, so the
        ' two rows always come out 900 then 901.
        Dim table = DataAccess.Fill(New DataTable(), "SELECT t.amount, d.account FROM AccountTransaction t JOIN Account a ON a.account_id = t.account_id " &
                                    "LEFT JOIN DeptorAccount d ON d.deptor_account_id = t.deptor_account_id WHERE a.manproc_id = @p0 AND t.transaction_type = 1 ORDER BY 1", Nothing, manprocId)
        ' Each row becomes "amount|account", e.g. "900|40702810" & mark & "0000"; a DBNull account
        ' joins as an empty string.
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    ' A debtor with two accounts and an income into each: the received incomes keep their own accounts.
    <Fact>
    Public Sub EachIncomeKeepsTheDebtorsAccountItCameTo()
        ' Eight hex characters mark this run's debtor name and account numbers.
        Dim mark = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim debtors As New DeptorDS()
        Dim debtor = DeptorBO.NewDeptorRow(debtors)
        debtor.name = "ООО Два счёта " & mark
        debtors.Deptor.AddDeptorRow(debtor)
        DeptorBO.Create(debtors)
        Dim procedures As New ManagerProcedureDS()
        Dim procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures)
        procedure.procedure_id = New Guid("00000006-0000-0000-0000-000000000000")
        procedure.deptor_id = debtor.deptor_id
        procedure.manager_id = Guid.NewGuid()
        procedures.ManagerProcedure.AddManagerProcedureRow(procedure)
        ManagerProcedureBO.Create(procedures)
        Dim debtorAccounts As New DeptorAccountDS()
        ' Each number is 8 + 8 + 4 = 20 characters; the two differ only in the last digit.
        For Each number In {"40702810" & mark & "0000", "40702810" & mark & "0001"}
            Dim account = DeptorAccountBO.NewDeptorAccountRow(debtorAccounts)
            account.deptor_id = debtor.deptor_id
            account.account = number
            debtorAccounts.DeptorAccount.AddDeptorAccountRow(account)
        Next
        DeptorAccountBO.Create(debtorAccounts)
        Dim accounts As New AccountDS()
        Dim group = AccountBO.NewAccountRow(accounts)
        group.manproc_id = procedure.manproc_id
        group.account_name = "Основной"
        group.account_group = 1
        accounts.Account.AddAccountRow(group)
        AccountBO.Create(accounts, 0)
        ' Income i (amount 900 + i) goes to debtor account i, so each amount tells which account
        ' it must keep after the round trip.
        For i As Integer = 0 To 1
            Dim income = AccountTransactionBO.NewAccountTransactionRow(accounts)
            income.account_id = group.account_id
            income.transaction_type = 1
            income.transaction_date = #3/5/2024#
            income.amount = 900 + i
            income.deptor_account_id = debtorAccounts.DeptorAccount(i).deptor_account_id
            accounts.AccountTransaction.AddAccountTransactionRow(income)
        Next
        ' Update saves the transactions held in the same AccountDS as the account created above.
        AccountTransactionBO.Update(accounts)

        Dim file = Path.Combine(Path.GetTempPath(), "procedure-" & mark & ".xml")
        Dim export As New ProcedureExport(procedure.manproc_id, debtor.deptor_id, procedure.procedure_id, file, False, False, "1", False, False, False, True)
        ' The export runs on the test's own thread with an unsignalled event, and the file is read
        ' by the import right after it returns.
        export.StartExport(New Threading.ManualResetEvent(False))
        Dim receiverId = Guid.NewGuid()
        ' A new receiver id, so the imported procedure is the only one of that manager, and Single
        ' fails on zero or several.
        Dim import As New ImportProcedure(receiverId, file, False, False, False, False, False, False, True)
        import.StartImport(New Threading.ManualResetEvent(False))

        Dim received = ManagerProcedureBO.GetByManagerId(receiverId).ManagerProcedure.Single()
        ' The source is checked against literal values first, so the comparison that follows can't
        ' pass on two empty results.
        Assert.Equal({"900|40702810" & mark & "0000", "901|40702810" & mark & "0001"}, Movements(procedure.manproc_id))
        Assert.Equal(Movements(procedure.manproc_id), Movements(received.manproc_id))
    End Sub

    ' The contacts of the file: a firm whose namesake is stored with another INN, and a contact
    ' without a name while one without a name is stored, are both new; and, the stored contacts
    ' overwritten from the file (CheckBoxProperties ticked), neither overwrites the stored one.
    <Fact>
    Public Sub ImportedContactLeavesANamesakeWithAnotherInnAndTheNamelessAlone()
        Dim mark = Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Next's upper bound is exclusive, so digits is always six characters (100000–999998).
        Dim digits = New Random().Next(100000, 999999).ToString()
        Dim stored As New ContactDS(), imported As New ContactDS()
        For Each ds In {stored, imported}
            Dim firm = ContactBO.NewContactRow(ds)
            firm.lastname = "ООО Тёзка " & mark
            ' Same name for both firms; the INNs differ only in their 4-character prefix.
            firm.inn = If(ds Is stored, "7701", "7702") & digits
            ds.Contact.AddContactRow(firm)
            Dim nameless = ContactBO.NewContactRow(ds)
            ' The nameless contacts get only a shortname; FillContactFullName then derives the
            ' full names for each dataset.
            nameless.shortname = If(ds Is stored, "Старый ", "Новый ") & mark
            ds.Contact.AddContactRow(nameless)
            ContactBO.FillContactFullName(ds)
        Next
        ' Only the stored set goes to the database; the imported set stays in memory as the file's
        ' contacts.
        ContactBO.Create(stored)

        ' The file path is Nothing: no file is read, because the contact methods below are called
        ' directly.
        Dim import As New ImportProcedure(Guid.NewGuid(), Nothing, True, False, False, False, False, False, False)
        ' Both imported contacts must count as new, 2 in all, even though each has a stored
        ' counterpart by name or by namelessness.
        Assert.Equal(2, import.GetNewContact(imported, New ContactDS()).Contact.Count)
        import.GetOldPropertyToContact(imported)

        ' After the overwrite, the stored contacts must still hold their own INN and shortname.
        Assert.Equal("7701" & digits, ContactBO.GetById(stored.Contact(0).contact_id).Contact(0).inn)
        Assert.Equal("Старый " & mark, ContactBO.GetById(stored.Contact(1).contact_id).Contact(0).shortname)
    End Sub
End Class
