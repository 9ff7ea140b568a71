' Base IHome that collects imported economic objects into in-memory datasets for one manproc.
' StartTransaction must come first: it loads the manproc's accounts into ds_account_tr, creates
' empty item-list and deptors-debt datasets, and asks the subclass for the ITransaction. Each Add
' method then appends a new row to one of those datasets and returns it wrapped in an object type;
' CreateAccount finds or adds an account by name. A subclass's committer later saves the datasets,
' and the preview hook DoPreviewRow can adjust rows before that.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Economic.Import
Imports GALRIRIX.Economic.Objects
Imports GALRIRIX.BLL

Namespace GALRIRIX.GARTARO.Interop
    Public MustInherit Class ObjectsHome
        Implements GALRIRIX.Economic.Objects.IHome

        Private _connection As DbConnection
        ''' <summary>
        ''' Public so the committer can read it; Nothing until StartTransaction runs.
        ''' </summary>
        Public ds_account_tr As AccountDS
        Public ds_massa As ItemListDS
        Public ds_massa_deptors_debt As DeptorsDebtDS
        ''' <summary>
        ''' Passed to every Massa wrapper and stamped on accounts created here.
        ''' </summary>
        Public _manproc_id As Guid
        Private _time_provider As GALRIRIX.Common.SimpleTimeProvider = New GALRIRIX.Common.SimpleTimeProvider()

        Protected MustOverride Function CreateTransaction(ByVal connection As DbConnection) As ITransaction

        Public Sub New(ByVal connection As DbConnection, ByVal manproc_id As Guid)
            Me._connection = connection
            Me._manproc_id = manproc_id
        End Sub

        ''' <summary>
        ''' Reloads all three datasets on each call, so rows added after an earlier start are
        ''' dropped.
        ''' </summary>
        Public Function StartTransaction() As ITransaction Implements GALRIRIX.Economic.Objects.IHome.StartTransaction
            ds_account_tr = AccountBO.GetAll(_manproc_id)
            ds_massa = New ItemListDS()
            ds_massa_deptors_debt = New DeptorsDebtDS()
            Return CreateTransaction(_connection)
        End Function

        Public ReadOnly Property TimeProvider() As GALRIRIX.Common.ITimeProvider Implements GALRIRIX.Economic.Objects.IHome.TimeProvider
            Get
                Return _time_provider
            End Get
        End Property

        ''' <summary>
        ''' Adds the row to ds_account_tr; the t argument is not used.
        ''' </summary>
        Public Function AddIncome(ByVal t As ITransaction) As IAccountTransaction Implements GALRIRIX.Economic.Objects.IHome.AddIncome
            Dim row As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(ds_account_tr)
            ds_account_tr.AccountTransaction.AddAccountTransactionRow(row)
            ' payment_date defaults to the current time only when NewAccountTransactionRow left it
            ' null.
            If row.Ispayment_dateNull() Then
                row.payment_date = DateTime.Now
            End If
            ' Income wraps the row together with this home.
            Return New Income(row, Me)
        End Function

        Public Function AddOutcome(ByVal t As ITransaction) As IAccountTransaction Implements GALRIRIX.Economic.Objects.IHome.AddOutcome
            Dim row As AccountDS.AccountTransactionRow = AccountTransactionBO.NewAccountTransactionRow(ds_account_tr)
            ds_account_tr.AccountTransaction.AddAccountTransactionRow(row)
            If row.Ispayment_dateNull() Then
                row.payment_date = DateTime.Now
            End If
            Return New Outcome(row, Me)
        End Function

        ''' <summary>
        ''' MassaCash, MassaNDS and MassaObject all add rows to ds_massa's ItemList table and differ
        ''' only in the wrapper returned; here the wrapper is built before the row joins the table.
        ''' </summary>
        Public Function AddMassaCash(ByVal t As ITransaction) As IMassaCash Implements GALRIRIX.Economic.Objects.IHome.AddMassaCash
            Dim row As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(ds_massa)
            Dim item As New MassaCash(row, _manproc_id)
            ds_massa.ItemList.AddItemListRow(row)
            Return item
        End Function

        Public Function AddMassaDeptorsDebt(ByVal t As ITransaction) As IMassaDeptorsDebt Implements GALRIRIX.Economic.Objects.IHome.AddMassaDeptorsDebt
            ' Deptors-debt rows go into their own dataset rather than ItemList.
            Dim row As DeptorsDebtDS.DeptorsDebtRow = DeptorDebtsBO.NewDeptorsDebtRow(ds_massa_deptors_debt)
            Dim item As New MassaDeptorsDebt(row, _manproc_id)
            ds_massa_deptors_debt.DeptorsDebt.AddDeptorsDebtRow(row)
            Return item
        End Function

        Public Function AddMassaNDS(ByVal t As ITransaction) As IMassaNDS Implements GALRIRIX.Economic.Objects.IHome.AddMassaNDS
            Dim row As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(ds_massa)
            Dim item As New MassaNDS(row, _manproc_id)
            ds_massa.ItemList.AddItemListRow(row)
            Return item
        End Function

        Public Function AddMassaObject(ByVal t As ITransaction) As IMassaObject Implements GALRIRIX.Economic.Objects.IHome.AddMassaObject
            Dim row As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(ds_massa)
            Dim item As New MassaObject(row, _manproc_id)
            ds_massa.ItemList.AddItemListRow(row)
            Return item
        End Function

        Public Function FindDuplicate(ByVal em As IEconomicItem) As IEconomicItem Implements GALRIRIX.Economic.Objects.IHome.FindDuplicate
            Return Nothing
        End Function

        Public ReadOnly Property EconomicItems() As IList Implements GALRIRIX.Economic.Objects.IHome.EconomicItems
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property AddedItems() As IList Implements GALRIRIX.Economic.Objects.IHome.AddedItems
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CustomFields() As IList Implements GALRIRIX.Economic.Objects.IHome.CustomFields
            Get
                Return Nothing
            End Get
        End Property

        Public Function AddCustomField(ByVal em As IEconomicItem, ByVal name As String, ByVal value As String) As ICustomField Implements GALRIRIX.Economic.Objects.IHome.AddCustomField
            Return Nothing
        End Function

        ''' <summary>
        ''' Forwards to the overridable hook, which does nothing in this base class.
        ''' </summary>
        Public Sub PreviewRow(ByVal row As PreviewRowBase) Implements GALRIRIX.Economic.Objects.IHome.PreviewRow
            DoPreviewRow(row)
        End Sub

        Protected Overridable Sub DoPreviewRow(ByVal row As PreviewRowBase)
        End Sub

        Public Function CreateAccount(ByVal name As String) As AccountDS.AccountRow
            ' Matching ignores case through ToLower; for example "Cash" finds an existing "cash"
            ' row and returns it instead of adding a second account.
            Dim account As AccountDS.AccountRow = ds_account_tr.Account.FirstOrDefault(Function(a) a.account_name.ToLower() = name.ToLower())
            If account Is Nothing Then
                ' A new row gets the name and manproc id and stays in ds_account_tr until the
                ' committer writes it with AccountBO.Create.
                account = AccountBO.NewAccountRow(ds_account_tr)
                account.account_name = name
                account.manproc_id = _manproc_id
                ds_account_tr.Account.AddAccountRow(account)
            End If
            Return account
        End Function

        Public Sub ChangeFields(ByVal item As IEconomicItem) Implements GALRIRIX.Economic.Objects.IHome.ChangeFields
        End Sub
    End Class
End Namespace
