' Presents one item-list row as a cash entry of the Massa. The constructor files the row under the
' system cash group. Each property then reads or writes a column of that row directly, so the
' wrapper holds no state of its own beyond the row.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.Economic.Import
Namespace GALRIRIX.GARTARO.Interop
Public Class MassaCash : Inherits MassaBase : Implements Economic.Objects.IMassaCash

    Public Sub New(ByVal transaction As GARTARO.Data.ItemListDS.ItemListRow, ByVal manproc_id As Guid)
        MyBase.new(transaction, manproc_id)
        ' Assigned in the constructor, so each row wrapped here is placed in the system cash
        ' group.
        Me._transaction.group_id = Data.DBCommon.GetGuid(Data.DBCommon.SystemItemGroups.ItemCash)
    End Sub

    Public Property Amount() As Double Implements Economic.Objects.IMassaCash.Amount
        Get
            Return _transaction.item_sum
        End Get
        Set(ByVal value As Double)
            _transaction.item_sum = value
        End Set
    End Property

    Public Property QuantityUnit() As String Implements Economic.Objects.IMassaCash.QuantityUnit
        Get
            Return _transaction.valuta
        End Get
        Set(ByVal value As String)
            _transaction.valuta = value
        End Set
    End Property

    Public Property TypeCash() As Integer Implements Economic.Objects.IMassaCash.TypeCash
        Get
            Return _transaction.type6
        End Get
        Set(ByVal value As Integer)
            _transaction.type6 = value
        End Set
    End Property

    Public Property Bank() As Object Implements Economic.Objects.IMassaCash.Bank
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)
            ' Accepts only a UIParameter, such as the one UCMassaCash.GetBank returns, and stores
            ' its Id. Any other value, including Nothing, leaves the bank column unchanged. The
            ' getter does not read the value back.
            If Not value Is Nothing AndAlso value.GetType Is GetType(UIParameter) Then
                _transaction.bank = CType(value, UIParameter).Id
            End If
        End Set
    End Property

End Class
End Namespace
