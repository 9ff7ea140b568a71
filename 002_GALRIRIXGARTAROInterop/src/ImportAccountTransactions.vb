' Connects the generic Excel import wizard for income and expense transactions to this
' application's account data for one manproc. ImportAccountTransactions.Init builds the wizard
' settings: an AccountTransactionsHome seeded with a default account, and a SelectPanelItem
' holding an income panel and an outcome panel. While rows are previewed, the home fills in the
' default account wherever a transaction has none. On commit, AccountTransactionCommitter writes
' the home's ds_account_tr dataset, accounts first and then transactions. The panels load the
' account list once per panel and open lookup dialogs for counterparty, category and bank account.
Imports GALRIRIX.Economic.Import
Imports GALRIRIX.Economic.Import.Xls
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Economic.Objects
Imports GALRIRIX.Economic.Objects.Import
Imports GALRIRIX.Economic.Objects.AccountTransactions
Imports GALRIRIX.Economic.Objects.AccountTransactions.Import
Imports GALRIRIX.BLL
Imports GALRIRIX.Economic.Subjects.Import
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.Economic.Import.Xls.Import

Namespace GALRIRIX.GARTARO.Interop
    Public Class ImportAccountTransactions
        Inherits ImportFromExcel

        Public Sub New(ByVal owner_form As Form)
            MyBase.New(owner_form)
        End Sub

        ''' <summary>
        ''' Returns the first entry of GetAccounts, so with no stored accounts it is the placeholder
        ''' entry and never Nothing, because GetAccounts never returns an empty array.
        ''' </summary>
        Protected Function GetDefaultAccountID(ByVal manproc_id As Guid) As UIParameter
            Dim accounts As UIParameter() = GetAccounts(manproc_id)
            Return accounts.FirstOrDefault
        End Function

        ''' <summary>
        ''' Maps each account row of the manproc to a UIParameter with account_name as text and
        ''' account_id as Id, keeping dataset order; for example two rows give a two-element array
        ''' and zero rows give the one-element placeholder array.
        ''' </summary>
        Public Shared Function GetAccounts(ByVal manproc_id As Guid) As UIParameter()
            Dim ds As AccountDS = AccountBO.GetAll(manproc_id)
            Dim accounts As UIParameter() = ds.Account.Select( _
            Function(row) New UIParameter(row.account_name) With {.Id = row.account_id}).ToArray
            ' The placeholder is built without assigning an Id, and it keeps the array non-empty
            ' so callers always have a default.
            If accounts.Count = 0 Then
                accounts = New UIParameter() {New UIParameter("Основной")}
            End If
            Return accounts
        End Function


        Protected Overrides Function Init() As Economic.Import.ImportSettings
            ' The default account is resolved once here, and the home applies it to every
            ' previewed row that lacks an account.
            Dim accountid As UIParameter = GetDefaultAccountID(Me._manproc_id)
            ' The home and the panels receive the same manproc id, so the preview default and the
            ' panel account lists come from the same account query.
            Return New ImportSettings() With _
            {.Home = New AccountTransactionsHome(DBCommon.g_Connection, _manproc_id, accountid),
             .SelectPanelItem = New SelectPanelItem(Me._manproc_id),
             .TitleWizard = "Импорт доходов/расходов"}

        End Function

        Protected Overrides Function ShowDialog(ByVal import_settings As ImportSettings) As DialogResult
            ' The wizard is shown modally over the owner form, and its result goes back to the
            ' ImportFromExcel base.
            Return New Economic.Objects.Import.AccountTransactions.WizardForm(import_settings).ShowDialog(_owner_form)
        End Function
    End Class

    ''' <summary>
    ''' Home for account transactions: adds default-account filling during preview and supplies the
    ''' committer that saves the dataset.
    ''' </summary>
    Public Class AccountTransactionsHome
        Inherits ObjectsHome
        ''' <summary>
        ''' May be Nothing, in which case DoPreviewRow leaves every row unchanged.
        ''' </summary>
        Protected _default_account As UIParameter
        Public Sub New(ByVal connection As DbConnection, ByVal manproc_id As Guid, ByVal default_account As UIParameter)
            MyBase.New(connection, manproc_id)
            Me._default_account = default_account
        End Sub

        Protected Overrides Function CreateTransaction(ByVal connection As DbConnection) As BLL.ITransaction
            ' The committer keeps a reference to this home, so it reads ds_account_tr at commit
            ' time, after the import has added its rows.
            Return New AccountTransactionCommit.AccountTransactionCommitter(Me, connection)
        End Function

        Protected Overrides Sub DoPreviewRow(ByVal row As Economic.Import.PreviewRowBase)
            If Not Me._default_account Is Nothing Then
                ' The row's Item is converted to AccountTransaction, so a row carrying another
                ' item type would raise an InvalidCastException here.
                Dim item As AccountTransaction = row.Item
                ' Only an empty account is replaced, so an account already set on the item is
                ' kept.
                If item.Account Is Nothing Then
                    item.Account = Me._default_account
                End If
            End If
        End Sub

    End Class

End Namespace

Namespace AccountTransactionCommit
    ''' <summary>
    ''' Saves the dataset prepared by an ObjectsHome within the database transaction held by the
    ''' base class.
    ''' </summary>
    Friend Class AccountTransactionCommitter
        Inherits TransactionBase
        Protected _home As GALRIRIX.GARTARO.Interop.ObjectsHome
        Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ObjectsHome, ByVal connection As DbConnection)
            MyBase.New(connection)
            Me._home = home
        End Sub
        Protected Overrides Sub DoCommit()
            ' Accounts are written before transactions, so account rows added through
            ' ObjectsHome.CreateAccount during the import reach the database ahead of the
            ' transaction rows.
            AccountBO.Create(_home.ds_account_tr, 0, Me._transaction)
            ' This call uses the same _transaction as the account write above.
            AccountTransactionBO.Update(_home.ds_account_tr, Me._transaction)
        End Sub
    End Class
End Namespace

Namespace GALRIRIX.GARTARO.Interop
    ''' <summary>
    ''' Gives the wizard its two panels, income and outcome, both bound to one manproc id.
    ''' </summary>
    Public Class SelectPanelItem
        Implements ISelectPanelItem

        Public Property _manproc_id As Guid

        Private _panels As PanelItem()
        Public Sub New(ByVal manproc_id As Guid)
            _manproc_id = manproc_id
            ' Each panel keeps its own account cache, so the account query runs at most once per
            ' panel.
            Me._panels = New PanelItem() {New UCIncome(_manproc_id), New UCOutcome(_manproc_id)}
        End Sub
        Public ReadOnly Property Panels() As PanelItem() Implements ISelectPanelItem.Panels
            Get
                Return Me._panels
            End Get
        End Property

        Public Function SelectPanel(ByVal type As System.Type) As PanelItem Implements ISelectPanelItem.SelectPanel
            ' Picks the panel whose CurrentType is the very same Type object, or Nothing when no
            ' panel matches.
            Return Me.Panels.FirstOrDefault(Function(p) p.CurrentType Is type)
        End Function
    End Class
    ''' <summary>
    ''' Income panel that takes its accounts from the database and its counterparty, category and
    ''' bank account from lookup dialogs.
    ''' </summary>
    Public Class UCIncome
        Inherits GALRIRIX.Economic.Objects.AccountTransactions.UCIncome
        Public Property _manproc_id As Guid
        Private _accounts As UIParameter() = Nothing

        Public Sub New(ByVal manproc_id As Guid)

            Me._manproc_id = manproc_id
        End Sub
        Public Overrides Function GetAccounts() As UIParameter()
            ' Cached after the first call, so accounts added later are not seen by this panel
            ' instance.
            If Me._accounts Is Nothing Then
                Dim ds As AccountDS = AccountBO.GetAll(_manproc_id)
                Me._accounts = ds.Account.Select( _
                Function(row) New UIParameter(row.account_name) With {.Id = row.account_id}).ToArray
                ' Same placeholder rule as ImportAccountTransactions.GetAccounts.
                If Me._accounts.Count = 0 Then
                    Me._accounts = New UIParameter() {New UIParameter("Основной")}
                End If
            End If
            Return Me._accounts
        End Function

        Protected Overrides Function GetPayment() As String
            Return DialogGetPayment()
        End Function
        Protected Overrides Function GetCategory() As String
            Return DialogGetCategory()
        End Function
        Protected Overrides Function GetDeptorAccount() As Object
            Return DialogDeptorAccount()
        End Function

        ''' <summary>
        ''' Shared so UCOutcome reuses it; OK returns the chosen contact's full name, and any other
        ''' dialog result returns Nothing.
        ''' </summary>
        Public Shared Function DialogGetPayment() As String
            Dim menu As LookupSettings = New LookupSettings("Выбор контрагента", New LookupFilter() {LSuiteFilters.ContactsAndChildren}, TypeLookup.Lookup)
            Dim ds As New FormLookup(menu)
            If ds.ShowDialog = DialogResult.OK Then
                ' SelectItem is converted to a ContactRow, matching the contacts filter used for
                ' this lookup.
                Dim row As ContactDS.ContactRow = ds.MyState.SelectItem
                Return row.ContactFullName
            End If
            Return Nothing
        End Function

        Public Shared Function DialogGetCategory() As String
            ' Lookup limited to income categories; returns category_name, or Nothing when the
            ' dialog is not confirmed.
            Dim menu As LookupSettings = New LookupSettings("Выбрать вид дохода", New LookupFilter() {LFilters.CategoriesIncomes}, TypeLookup.Lookup)
            Dim ds As New FormLookup(menu)
            If ds.ShowDialog = DialogResult.OK Then
                Dim row As AccountDS.AccountCategoryRow = ds.MyState.SelectItem
                Return row.category_name
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns a UIParameter whose text is "bank - account" and whose Id is account_contact_id;
        ''' for example bank_fullname "North Bank" and account "4070" give "North Bank - 4070".
        ''' </summary>
        Public Shared Function DialogDeptorAccount() As Object
            Dim menu As LookupSettings = New LookupSettings("Выбор банковского счета", New LookupFilter() {LFilters.DeptorAccount}, TypeLookup.Lookup)
            Dim ds As New FormLookup(menu)
            If ds.ShowDialog = DialogResult.OK Then
                Dim row As DeptorAccountDS.DeptorAccountRow = ds.MyState.SelectItem
                Return New UIParameter(String.Format("{0} - {1}", row.bank_fullname, row.account)) With {.Id = row.account_contact_id}
            End If
            Return Nothing
        End Function

    End Class
    ''' <summary>
    ''' Outcome panel with the same account caching as UCIncome; it reuses UCIncome's counterparty
    ''' and bank dialogs but uses expense categories.
    ''' </summary>
    Public Class UCOutcome
        Inherits GALRIRIX.Economic.Objects.AccountTransactions.UCOutcome
        Public Property _manproc_id As Guid
        Private _accounts As UIParameter() = Nothing
        Public Sub New(ByVal manproc_id As Guid)
            Me._manproc_id = manproc_id
        End Sub
        Public Overrides Function GetAccounts() As UIParameter()
            If Me._accounts Is Nothing Then
                Dim ds As AccountDS = AccountBO.GetAll(_manproc_id)
                Me._accounts = ds.Account.Select( _
                Function(row) New UIParameter(row.account_name) With {.Id = row.account_id}).ToArray
                If Me._accounts.Count = 0 Then
                    Me._accounts = New UIParameter() {New UIParameter("Основной")}
                End If
            End If
            Return Me._accounts
        End Function
        Protected Overrides Function GetPayment() As String
            Return UCIncome.DialogGetPayment
        End Function
        Protected Overrides Function GetCategory() As String
            ' Category and subcategory both go to the expense category lookup.
            Return GetSubcategory()
        End Function
        Protected Overrides Function GetDeptorAccount() As Object
            Return UCIncome.DialogDeptorAccount
        End Function
        Protected Overrides Function GetSubcategory() As String
            ' Lookup limited to expense categories; returns category_name, or Nothing when the
            ' dialog is not confirmed.
            Dim menu As LookupSettings = New LookupSettings("Выбрать вид расхода", New LookupFilter() {LFilters.CategoriesExpences}, TypeLookup.Lookup)
            Dim ds As New FormLookup(menu)
            If ds.ShowDialog = DialogResult.OK Then
                Dim row As AccountDS.AccountCategoryRow = ds.MyState.SelectItem
                Return row.category_name
            End If
            Return Nothing
        End Function

    End Class
End Namespace
