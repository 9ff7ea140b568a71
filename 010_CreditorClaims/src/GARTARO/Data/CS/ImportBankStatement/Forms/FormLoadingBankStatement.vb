' Reads a client-bank exchange file line by line into one key/value dictionary per document
' section. It keeps only documents whose payee or payer account is one of the debtor's, and adds
' one grid row per kept document at the same index. Double-clicking a row lets the user pick a
' contact, which replaces the counterparty shown in column 4. OK turns each kept document into a
' transaction of the chosen procedure account, with the counterparty taken from that grid cell,
' writes them all in one database transaction and closes.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Data.CS.ImportBankStatement.Model

Namespace GARTARO.Data.CS.ImportBankStatement.Forms
''' <summary>
''' Loads a bank statement in the client-bank exchange format (1CClientBankExchange): each payment
''' document to one of the debtor's accounts becomes an income, each from one of them an outcome,
''' of the chosen account of the procedure; the documents are shown before they are written.
''' </summary>
Public Class FormLoadingBankStatement
    Inherits Form

    Private ReadOnly _userId As Guid
    Private ReadOnly _connection As IDbConnection
    Private ReadOnly _bridge As IBankStatementBridge
    Private ReadOnly _debtorAccounts As DeptorAccountDS
    Private ReadOnly _account As New ComboBox With {.Width = 300, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "account_name"}
    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' Indexes match the grid rows; OnOk pairs document i with row i, so the two lists must change
    ''' together.
    ''' </summary>
    Private ReadOnly _documents As New List(Of Dictionary(Of String, String))

    Public Sub New(ByVal userId As Guid, ByVal manProcId As Guid, ByVal connection As IDbConnection, ByVal bridge As IBankStatementBridge)
        _userId = userId
        _connection = connection
        _bridge = bridge
        _debtorAccounts = DeptorAccountBO.GetByManprocId(manProcId)
        Text = "Импорт банковской выписки"
        Size = New Size(820, 480)
        ' The combo holds AccountRow objects shown by account_name, and OnOk casts the selected
        ' item back to AccountRow.
        _account.Items.AddRange(AccountBO.GetAll(manProcId).Account.Cast(Of Object)().ToArray())
        If _account.Items.Count > 0 Then _account.SelectedIndex = 0
        For Each column In {"Дата", "Номер", "Вид", "Сумма", "Контрагент", "Назначение платежа"}
            _grid.Columns.Add(column, column)
        Next
        AddHandler _grid.CellDoubleClick, AddressOf OnCounterpartyDoubleClick
        Dim open As New Button With {.Text = "Открыть выписку...", .AutoSize = True}
        AddHandler open.Click, AddressOf OnOpen
        Dim ok As New Button With {.Text = "Загрузить", .AutoSize = True}
        AddHandler ok.Click, AddressOf OnOk
        Dim top As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        top.Controls.AddRange({open, New Label With {.Text = "Счет процедуры", .AutoSize = True}, _account, ok})
        Controls.Add(_grid)
        Controls.Add(top)
    End Sub

    ''' <summary>The debtor's account of a document (by number): income when it receives, outcome when it pays; Nothing when neither.</summary>
    Private Function DebtorAccountOf(ByVal document As Dictionary(Of String, String), ByRef income As Boolean) As DeptorAccountDS.DeptorAccountRow
        ' The first debtor account in dataset order that matches either side wins, and for that
        ' account the payee side is tested first. A transfer between two of the debtor's accounts
        ' is therefore booked once, on whichever account comes first. Numbers are compared
        ' exactly, without trimming.
        For Each candidate In _debtorAccounts.DeptorAccount
            If candidate.account = Value(document, "ПолучательСчет") Then income = True : Return candidate
            If candidate.account = Value(document, "ПлательщикСчет") Then income = False : Return candidate
        Next
        Return Nothing
    End Function

    Private Shared Function Value(ByVal document As Dictionary(Of String, String), ByVal key As String) As String
        Dim text As String = Nothing
        ' A missing key gives an empty string, so documents without some fields still load.
        Return If(document.TryGetValue(key, text), text, String.Empty)
    End Function

    Private Sub OnOpen(ByVal sender As Object, ByVal e As EventArgs)
        Using dialog As New OpenFileDialog With {.Filter = "Выписка (*.txt)|*.txt|Все файлы|*.*"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then LoadStatement(dialog.FileName)
        End Using
    End Sub

    ''' <summary>Reads the statement's documents that touch the debtor's accounts into the list (the earlier ones are dropped).</summary>
    Public Sub LoadStatement(ByVal fileName As String)
        _documents.Clear()
        _grid.Rows.Clear()
        Dim document As Dictionary(Of String, String) = Nothing
        ' The file is read with code page 1251.
        For Each line In IO.File.ReadAllLines(fileName, System.Text.Encoding.GetEncoding(1251))
            ' The line is split at the first "=" only, so values that contain "=" stay whole; a
            ' line without "=" gives one part.
            Dim pair = line.Split(New Char() {"="c}, 2)
            If pair(0) = "СекцияДокумент" Then
                ' The section header's value is stored as "Вид". Because only the first value of a
                ' key is kept, a later "Вид=" line inside the section is ignored.
                document = New Dictionary(Of String, String) From {{"Вид", If(pair.Length > 1, pair(1), "")}}
            ElseIf pair(0) = "КонецДокумента" AndAlso document IsNot Nothing Then
                Dim income As Boolean
                If DebtorAccountOf(document, income) IsNot Nothing Then
                    _documents.Add(document)
                    _grid.Rows.Add(Value(document, "Дата"), Value(document, "Номер"), If(income, "Поступление", "Списание"), Value(document, "Сумма"),
                                   Value(document, If(income, "Плательщик1", "Получатель1")), Value(document, "НазначениеПлатежа"))
                End If
                ' Resetting to Nothing makes lines outside a section, such as the file header,
                ' fall through unused.
                document = Nothing
            ElseIf document IsNot Nothing AndAlso pair.Length = 2 AndAlso Not document.ContainsKey(pair(0)) Then
                document.Add(pair(0), pair(1))
            End If
        Next
    End Sub

    ''' <summary>Shows the counterparty a row names, when the user picks one in the contacts' list.</summary>
    Private Sub OnCounterpartyDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 Then Return
        Dim contactId = _bridge.OpenContactForm()
        ' Only the shown text changes, but OnOk saves this cell's value as the counterparty, so
        ' the choice is what gets written.
        If contactId <> Guid.Empty Then _grid.Rows(e.RowIndex).Cells(4).Value = ContactBO.GetById(contactId).Contact(0)("ContactFullName").ToString()
    End Sub

    Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
        ' Without a selected account or any documents, OK does nothing and the form stays open.
        If _account.SelectedItem Is Nothing OrElse _documents.Count = 0 Then Return
        Dim accountId = CType(_account.SelectedItem, AccountDS.AccountRow).account_id
        Dim ds As New AccountDS()
        For index = 0 To _documents.Count - 1
            Dim document = _documents(index)
            Dim income As Boolean
            ' The same dataset is searched again, so each document gets the same account and
            ' direction as when it was loaded.
            Dim debtorAccount = DebtorAccountOf(document, income)
            Dim dateText = Value(document, If(income, "ДатаПоступило", "ДатаСписано"))
            ' Income uses ДатаПоступило and outcome uses ДатаСписано, falling back to Дата when
            ' that is empty. Any text not in dd.MM.yyyy throws before anything is written.
            Dim [date] = Date.ParseExact(If(dateText = "", Value(document, "Дата"), dateText), "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
            ' Income is passed as 1, outcome as TransactionType.Outcome. The amount is parsed with
            ' the invariant culture, so "1500.50" gives 1500.50, while "1500,50" does not parse as
            ' that amount.
            CreditorClaims.AccountTransactionImporter1C.AddTransaction(ds, accountId, If(income, 1S, CShort(CreditorClaims.TransactionType.Outcome)), [date],
                Decimal.Parse(Value(document, "Сумма"), Globalization.CultureInfo.InvariantCulture), Value(document, "Номер"), Value(document, "Вид"),
                CStr(_grid.Rows(index).Cells(4).Value), Value(document, "НазначениеПлатежа"), debtorAccount.deptor_account_id, _userId)
        Next
        ' All rows go through one transaction, and leaving the Using block without Commit disposes
        ' it uncommitted.
        Using transaction = _connection.BeginTransaction()
            AccountTransactionBO.Update(ds, transaction)
            transaction.Commit()
        End Using
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
