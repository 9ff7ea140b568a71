' Wraps an account transaction row as an income entry, marking the row as transaction type 1 when
' constructed.
Imports GALRIRIX.GARTARO.Data.AccountDS

Namespace GALRIRIX.GARTARO.Interop
    Public Class Income
        Inherits AccountTransaction


        Public Sub New(ByVal account_transaction As AccountTransactionRow, ByVal home As ObjectsHome)
            ' The base constructor runs first, before the row's type is overwritten.
            MyBase.New(account_transaction, home)
            ' Type 1 leaves Amount unsigned on set.
            _account_transaction.transaction_type = 1
        End Sub


    End Class
End Namespace
