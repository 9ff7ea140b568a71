' Commits imported VAT rows inside the transaction the base class opened. DoCommit ensures item
' numbers on the home's ds_massa dataset and then writes it through ItemListBO, which are the same
' two steps ObjectsKMTransaction takes.
Imports GALRIRIX.Economic.Objects
Imports GALRIRIX.Economic.Objects.Massa
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common


Namespace AccountTransactionCommit

#Region "Импорт ндс"

  ''' <summary>
  ''' Транзакция процесса работы c объектами в рамках Массы
  ''' </summary>
  ''' <remarks></remarks>
  Friend Class MassaNDSTransaction
    Inherits ObjectsTransactionBase

    Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ObjectsHome, ByVal connection As DbConnection)

      MyBase.New(home, connection)

    End Sub


    Protected Overrides Sub DoCommit()
      EnsureItemNumber()
      ItemListBO.Create(_home.ds_massa, _transaction)
    End Sub



  End Class
#End Region

End Namespace
