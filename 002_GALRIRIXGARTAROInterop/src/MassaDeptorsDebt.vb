' Adapts one debt row for the import interfaces and binds it to a manproc_id that is written into
' the row. The constructor resets the row to defaults. After that, each property reads or writes a
' single column. A few setters adjust their input: a null debtor name becomes empty, an empty
' address becomes "-", and null dates are ignored. Delete, StartEdit and Name do nothing.
Namespace GALRIRIX.GARTARO.Interop
Public Class MassaDeptorsDebt
    Implements Economic.Objects.IMassaDeptorsDebt
    Protected _transaction As GARTARO.Data.DeptorsDebtDS.DeptorsDebtRow
    Protected _manproc_id As Guid
    Public Sub New(ByVal transaction As GARTARO.Data.DeptorsDebtDS.DeptorsDebtRow, ByVal manproc_id As Guid)
        _transaction = transaction
        _manproc_id = manproc_id
        ' _manproc_id must be assigned before this call, because SetDefaultValues copies it from
        ' the field, not from the argument. Reversing the order would store the field's default
        ' instead of manproc_id.
        SetDefaultValues(_transaction)
    End Sub

    ''' <summary>
    ''' Overwrites existing values, so wrapping a row that already holds data resets its number to
    ''' 1, price and sum to 0, sold flag to False and debtor texts to empty. comment, DebtValue,
    ''' DebtDate, inn and item_exclude are left as found.
    ''' </summary>
    Protected Sub SetDefaultValues(ByVal transaction As GARTARO.Data.DeptorsDebtDS.DeptorsDebtRow)
        transaction.manproc_id = Me._manproc_id
        transaction.price_sold = 0
        transaction.item_sold = False
        transaction.DebtNumber = 1
        transaction.DebitorName = String.Empty
        transaction.DebitorAddress = String.Empty
        transaction.Summ = 0
        transaction.DebtStatus = CType(0, Byte)
    End Sub


    Public Sub Delete(ByVal t As GALRIRIX.BLL.ITransaction) Implements Economic.Objects.IObject.Delete
    End Sub

    Public Sub StartEdit(ByVal t As GALRIRIX.BLL.ITransaction) Implements GALRIRIX.BLL.IEditable.StartEdit

    End Sub

    Public ReadOnly Property Type() As System.Type Implements Economic.Import.IEconomicItem.Type
        Get
            Return Me.GetType
        End Get
    End Property

    Public Property Note() As String Implements Economic.Import.INoteable.Note
        Get
            Return _transaction.comment
        End Get
        Set(ByVal value As String)
            _transaction.comment = value
        End Set
    End Property

    Public Property Name() As String Implements Economic.Import.INamed.Name
        Get
            ' Name always reads as empty, and its setter discards the value. The debtor's name is
            ' reached through Debitor instead.
            Return String.Empty
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Property Number() As Integer Implements Economic.Import.INumbered.Number
        Get
            Return _transaction.DebtNumber
        End Get
        Set(ByVal value As Integer)
            _transaction.DebtNumber = value
        End Set
    End Property

    Public Property Amount() As Double Implements Economic.Import.IQuantifiable.Amount
        Get
            Return _transaction.Summ
        End Get
        Set(ByVal value As Double)
            _transaction.Summ = value
        End Set
    End Property

    Public Property AssessedValue() As Double Implements Economic.Objects.IMassaDeptorsDebt.AssessedValue
        Get
            Return _transaction.DebtValue
        End Get
        Set(ByVal value As Double)
            _transaction.DebtValue = value
        End Set
    End Property

    Public Property [Date]() As Nullable(Of Date) Implements Economic.Import.IDated.Date
        Get
            Return _transaction.DebtDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' A null date is ignored rather than clearing DebtDate, so the previous value stays.
            If value.HasValue Then
                _transaction.DebtDate = value.Value
            End If
        End Set
    End Property

    Public Property Debitor() As String Implements Economic.Objects.IMassaDeptorsDebt.Debitor
        Get
            Return _transaction.DebitorName
        End Get
        Set(ByVal value As String)
            ' Null becomes an empty string, matching the default from SetDefaultValues; an empty
            ' string is stored as is.
            If value Is Nothing Then
                _transaction.DebitorName = String.Empty
            Else
                _transaction.DebitorName = value
            End If
        End Set
    End Property

    Public Property DebitorAddress() As String Implements Economic.Objects.IMassaDeptorsDebt.DebitorAddress
        Get
            Return _transaction.DebitorAddress
        End Get
        Set(ByVal value As String)
            ' Unlike Debitor, both null and empty map to "-", so this setter never leaves the
            ' address column empty.
            If String.IsNullOrEmpty(value) Then
                _transaction.DebitorAddress = "-"
            Else
                _transaction.DebitorAddress = value
            End If
        End Set
    End Property

    Public Property INN() As String Implements Economic.Objects.IMassaDeptorsDebt.INN
        Get
            Return _transaction.inn
        End Get
        Set(ByVal value As String)
            _transaction.inn = value
        End Set
    End Property
    Public Property IsExclude() As Boolean Implements Economic.Objects.IMassaDeptorsDebt.IsExclude
        Get
            Return _transaction.item_exclude
        End Get
        Set(ByVal value As Boolean)
            _transaction.item_exclude = value
        End Set
    End Property
End Class
End Namespace
