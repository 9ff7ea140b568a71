' Commits imported debtor-debt rows. The base class opens the database transaction, and DoCommit
' runs inside it. DoCommit first ensures debt numbers, then writes the home's debt dataset through
' DeptorDebtsBO on that same transaction.
Imports GALRIRIX.Economic.Objects
Imports GALRIRIX.Economic
Imports GALRIRIX.Economic.Objects.Import.Massa
Imports GALRIRIX.Economic.Subjects
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Economic.Import

Namespace AccountTransactionCommit
#Region "Импорт Дебиторки"

  ''' <summary>
  ''' Транзакция процесса работы c объектами деьиторской задолжености 
  ''' </summary>
  ''' <remarks></remarks>
  Friend Class DeptorsDebtTransaction
    Inherits ObjectsTransactionBase

    Public Sub New(ByVal home As GALRIRIX.GARTARO.Interop.ObjectsHome, ByVal connection As DbConnection)

      MyBase.New(home, connection)

    End Sub


    Protected Overrides Sub DoCommit()
      ' Runs before Create so the numbering step acts on the rows before they are written.
      EnsureDebtNumber()
      DeptorDebtsBO.Create(_home.ds_massa_deptors_debt, _transaction)
    End Sub

  End Class
#End Region
End Namespace
