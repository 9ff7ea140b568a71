' Creates an outgoing transaction: the constructor marks the row as type 2, so Amount reverses its
' sign.
Imports GALRIRIX.GARTARO.Data.AccountDS

Namespace GALRIRIX.GARTARO.Interop
    Public Class Outcome
        Inherits AccountTransaction


        Public Sub New(ByVal account_transaction As AccountTransactionRow, ByVal home As ObjectsHome)
            MyBase.New(account_transaction, home)
            _account_transaction.transaction_type = 2
        End Sub


    End Class
End Namespace
