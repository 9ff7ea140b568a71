' Exposes one AccountTransactionRow through the IAccountTransaction interface, with each property
' reading or writing a row column directly. Amount changes sign for rows whose transaction_type is
' 2. Both date setters replace Date.MinValue with today's date. ObjectsHome is used only when an
' account is given by name without an id, to get a row whose account_id is stored.
Imports GALRIRIX.GARTARO.Data.AccountDS

Namespace GALRIRIX.GARTARO.Interop
    Public Class AccountTransaction
        Implements GALRIRIX.Economic.Objects.IAccountTransaction

        ''' <summary>
        ''' Row behind every property, held by reference, so each setter changes the caller's row.
        ''' It is Protected so that Outcome can set transaction_type in its constructor.
        ''' </summary>
        Protected _account_transaction As AccountTransactionRow

        ''' <summary>
        ''' Used only by the Account setter, to create an account row from a name.
        ''' </summary>
        Protected _home As ObjectsHome

        Public Sub New(ByVal account_transaction As AccountTransactionRow, ByVal home As ObjectsHome)
            _account_transaction = account_transaction
            _home = home
        End Sub
        Public Sub Delete(ByVal t As GALRIRIX.BLL.ITransaction) Implements GALRIRIX.Economic.Objects.IAccountTransaction.Delete
            'не реализовано
        End Sub

        Public Sub StartEdit(ByVal t As GALRIRIX.BLL.ITransaction) Implements GALRIRIX.Economic.Objects.IAccountTransaction.StartEdit
            'не реализовано
        End Sub

        Public ReadOnly Property Type() As System.Type Implements GALRIRIX.Economic.Objects.IAccountTransaction.Type
            Get
                ' Returns the runtime type, so an Outcome instance reports Outcome and not
                ' AccountTransaction.
                Return Me.[GetType]()
            End Get
        End Property

        Public Property Note() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.Note
            Get
                Return _account_transaction.notes
            End Get
            Set(ByVal value As String)
                _account_transaction.notes = value
            End Set
        End Property

        ''' <summary>
        ''' The row keeps the amount as Decimal and the property exposes it as Double. CDec in the
        ''' setter throws OverflowException for values outside the Decimal range, such as infinity.
        ''' </summary>
        Public Property Amount() As Double Implements GALRIRIX.Economic.Objects.IAccountTransaction.Amount
            Get
                If _account_transaction.transaction_type = 2 Then
                    Return CDbl(_account_transaction.amount) * (-1)
                End If
                Return CDbl(_account_transaction.amount)
            End Get
            Set(ByVal value As Double)
                ' Outgoing rows (type 2) store the sign flipped, and the getter flips it
                ' back: setting 150.5 stores -150.5, and Amount then reads 150.5.
                If _account_transaction.transaction_type = 2 Then
                    value = value * (-1)
                End If
                _account_transaction.amount = CDec(value)
            End Set
        End Property

        Public Property Contact() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.Contact
            Get
                Return _account_transaction.payer
            End Get
            Set(ByVal value As String)
                _account_transaction.payer = value
            End Set
        End Property

        Public Property DoumentNumber() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.DoumentNumber
            Get
                Return _account_transaction.docnum
            End Get
            Set(ByVal value As String)
                _account_transaction.docnum = value
            End Set
        End Property

        Public Property DocumentType() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.DocumentType
            Get
                Return _account_transaction.doctype
            End Get
            Set(ByVal value As String)
                _account_transaction.doctype = value
            End Set
        End Property

        Public Property DateDocument() As Date Implements GALRIRIX.Economic.Objects.IAccountTransaction.DateDocument
            Get
                Return _account_transaction.transaction_date
            End Get
            Set(ByVal value As Date)
                ' An unset Date (Date.MinValue) is not stored. It becomes today's date with the
                ' time part dropped, so assigning Nothing on 5 March at 14:30 stores 5 March at
                ' 00:00.
                If value > Date.MinValue Then
                    _account_transaction.transaction_date = value
                Else
                    _account_transaction.transaction_date = Date.Now.Date
                End If
            End Set
        End Property

        Public Property DateTransaction() As Date Implements GALRIRIX.Economic.Objects.IAccountTransaction.DateTransaction
            Get
                Return _account_transaction.payment_date
            End Get
            Set(ByVal value As Date)
                ' Same rule as DateDocument: Date.MinValue is replaced by today's date at
                ' midnight.
                If value > Date.MinValue Then
                    _account_transaction.payment_date = value
                Else
                    _account_transaction.payment_date = Date.Now.Date
                End If
            End Set
        End Property

        Public Property BasePayment() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.BasePayment
            Get
                Return _account_transaction.payment_basing
            End Get
            Set(ByVal value As String)
                _account_transaction.payment_basing = value
            End Set
        End Property

        Public Property Category() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.Category
            Get
                Return _account_transaction.category
            End Get
            Set(ByVal value As String)
                _account_transaction.category = value
            End Set
        End Property

        Public Property SubCategory() As String Implements GALRIRIX.Economic.Objects.IAccountTransaction.SubCategory
            Get
                Return _account_transaction.subcategory
            End Get
            Set(ByVal value As String)
                _account_transaction.subcategory = value
            End Set
        End Property

        Public Property DeptorAccount() As Object Implements GALRIRIX.Economic.Objects.IAccountTransaction.DeptorAccount
            Get
                Return Nothing
            End Get
            Set(ByVal value As Object)
                ' Acts only when the runtime type is exactly UIParameter, because Is compares
                ' types and does not accept subclasses. Nothing and any other object leave
                ' deptor_account_id unchanged.
                If Not value Is Nothing AndAlso value.GetType Is GetType(Economic.Import.UIParameter) Then
                    _account_transaction.deptor_account_id = CType(CType(value, GALRIRIX.Economic.Import.UIParameter).Id, Guid)
                End If

            End Set
        End Property

        Public Property Account() As Economic.Import.UIParameter Implements GALRIRIX.Economic.Objects.IAccountTransaction.Account
            Get
                Return Nothing
            End Get
            Set(ByVal value As Economic.Import.UIParameter)
                ' A non-empty Guid id is stored as it is and wins over the name. With an empty id
                ' and a non-empty name, the id of the row returned by CreateAccount is stored.
                ' Nothing, or an empty id with an empty name, leaves account_id unchanged.
                If Not value Is Nothing Then
                    If CType(value.Id, Guid) <> Guid.Empty Then
                        _account_transaction.account_id = CType(value.Id, Guid)
                        Return
                    Else
                        If Not String.IsNullOrEmpty(value.Name) Then
                            Dim account As GARTARO.Data.AccountDS.AccountRow
                            account = _home.CreateAccount(value.Name)
                            _account_transaction.account_id = account.account_id
                        End If
                    End If
                End If
            End Set
        End Property
    End Class
End Namespace
