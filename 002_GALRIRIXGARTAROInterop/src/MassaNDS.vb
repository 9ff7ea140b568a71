' Wraps an item row as an NDS entry. After MassaBase receives the row and manproc_id, the
' constructor stamps group_id with the Guid of the system ItemNDS group, and Amount reads and
' writes item_sum.
Namespace GALRIRIX.GARTARO.Interop
Public Class MassaNDS : inherits MassaBase : Implements Economic.Objects.IMassaNDS

    Public Sub New(ByVal transaction As GARTARO.Data.ItemListDS.ItemListRow, ByVal manproc_id As Guid)
        MyBase.new(transaction, manproc_id)
        Me._transaction.group_id = Data.DBCommon.GetGuid(Data.DBCommon.SystemItemGroups.ItemNDS)
    End Sub

    Public Property Amount() As Double Implements Economic.Objects.IMassaNDS.Amount
        Get
            Return _transaction.item_sum
        End Get
        Set(ByVal value As Double)
            _transaction.item_sum = value
        End Set
    End Property
End Class
End Namespace
