' Wraps one ItemList row of the bankruptcy estate for the import and commits new estate rows.
' MassaBase stamps the procedure id onto the row and resets its name, prices, sold flag, sum and
' tag. Note, Name and Number then read and write the row's columns directly. In the
' AccountTransactionCommit namespace, the transaction classes give the first item or debt row the
' next free number before it is saved.
Imports GALRIRIX.Economic
Imports GALRIRIX.Economic.Import
Imports GALRIRIX.Economic.Objects
Imports GALRIRIX.Economic.Objects.Import.Massa
Imports GALRIRIX.Economic.Subjects
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace GALRIRIX.GARTARO.Interop

  ''' <summary>
  ''' Класс, представляющий денежные средства в конкурной массе
  ''' </summary>
  ''' <remarks></remarks>
#Region " Предка "
  Public Class MassaBase
    Implements IMassa


    Protected _transaction As ItemListDS.ItemListRow
    Protected _manproc_id As Guid

    Public Sub New(ByVal transaction As ItemListDS.ItemListRow, ByVal manproc_id As Guid)
      _transaction = transaction
      _manproc_id = manproc_id
      ' Any name, prices or tag already in the row are overwritten here, so such values must be
      ' set through the wrapper after construction.
      SetDefaultValues(_transaction)
    End Sub

    Protected Sub SetDefaultValues(ByVal transaction As ItemListDS.ItemListRow)
      ' The procedure id comes from the field, not a parameter, so the constructor has to assign
      ' _manproc_id before calling this.
      transaction.manproc_id = _manproc_id
      transaction.name = String.Empty
      transaction.price_balance = 0
      transaction.price_estimation = 0
      transaction.price_permanent = 0
      transaction.price_sold = 0
      transaction.item_sold = False
      transaction.item_sum = 0
      transaction.tag = 0
    End Sub

#Region "IMassa"

    Public Sub Delete(ByVal t As BLL.ITransaction) Implements IMassa.Delete

    End Sub

    Public Sub StartEdit(ByVal t As BLL.ITransaction) Implements IMassa.StartEdit

    End Sub

    Public ReadOnly Property Type() As System.Type Implements IMassa.Type
      Get
        Return Me.GetType
      End Get
    End Property

    Public Property Note() As String Implements IMassa.Note
      Get
        Return _transaction.comment
      End Get
      Set(ByVal value As String)
        _transaction.comment = value
      End Set
    End Property


    Public Property Name() As String Implements IMassa.Name
      Get
        Return _transaction.name
      End Get
      Set(ByVal value As String)
        ' Nothing is stored as an empty string, so the name column stays non-null, as
        ' SetDefaultValues leaves it.
        If value Is Nothing Then
          _transaction.name = String.Empty
        Else
          _transaction.name = value
        End If
      End Set
    End Property


    Public Property Number() As Integer Implements IMassa.Number
      Get
        Return _transaction.item_number
      End Get
      Set(ByVal value As Integer)
        ' Convert.ToInt16 throws OverflowException outside -32768..32767, and the empty Catch
        ' swallows it. For example, setting 40000 leaves the previously stored number unchanged.
        Try
          _transaction.item_number = Convert.ToInt16(value)
        Catch
        End Try
      End Set
    End Property

#End Region


  End Class
#End Region

End Namespace

Namespace AccountTransactionCommit

  Friend Class ObjectsTransactionBase
    Inherits TransactionBase

    Protected _home As GALRIRIX.GARTARO.Interop.ObjectsHome

    Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ObjectsHome, ByVal connection As DbConnection)
      MyBase.New(connection)
      _home = home
    End Sub

    ''' <summary>
    ''' The base commit writes nothing; subclasses override it to save their rows.
    ''' </summary>
    Protected Overrides Sub DoCommit()
    End Sub

    Protected Sub EnsureItemNumber()
      If _home.ds_massa.ItemList.Count > 0 Then
        Dim row As ItemListDS.ItemListRow = _home.ds_massa.ItemList(0)
        ' Only the first row is numbered, and only when it has no positive number. For example, if
        ' GetLastNumber returns 7, the row gets 8, narrowed to Short.
        If row.Isitem_numberNull() OrElse row.item_number <= 0 Then
          row.item_number = CShort(ItemListBO.GetLastNumber(_home._manproc_id, _transaction) + 1L)
        End If
      End If
    End Sub

    Protected Sub EnsureDebtNumber()
      If _home.ds_massa_deptors_debt.DeptorsDebt.Count > 0 Then
        Dim row As DeptorsDebtDS.DeptorsDebtRow = _home.ds_massa_deptors_debt.DeptorsDebt(0)
        If row.IsDebtNumberNull() OrElse row.DebtNumber <= 0 Then
          ' Same rule for debts: last debt number plus one. DebtNumber takes the Long without
          ' narrowing.
          row.DebtNumber = DeptorDebtsBO.GetLastNumber(_home._manproc_id, _transaction) + 1L
        End If
      End If
    End Sub

  End Class

  Friend Class MassaCashTransaction
    Inherits ObjectsTransactionBase

    Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ObjectsHome, ByVal connection As DbConnection)
      MyBase.New(home, connection)
    End Sub

    Protected Overrides Sub DoCommit()
      ' Numbering runs first so the row is saved with its number. GetLastNumber gets the same
      ' _transaction that Create then uses.
      EnsureItemNumber()
      ItemListBO.Create(_home.ds_massa, _transaction)
    End Sub

  End Class

End Namespace
