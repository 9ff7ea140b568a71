' Adapts an item row as a property object for the import interfaces, using the _transaction row
' inherited from MassaBase. The constructor tags the row with the system ItemObject group, and
' most properties map to one column each. The sale and write-off setters also raise item_sold or
' is_write_off when given a meaningful value, and they never lower it. Those flags therefore stay
' set once any sale or write-off data has been assigned. Group and SubGroup accept only
' UIParameter values and always read back as Nothing.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.Economic.Import
Namespace GALRIRIX.GARTARO.Interop
Public Class MassaObject : Inherits MassaBase : Implements Economic.Objects.IMassaObject

    Public Sub New(ByVal transaction As GARTARO.Data.ItemListDS.ItemListRow, ByVal manproc_id As Guid)
        MyBase.new(transaction, manproc_id)
        ' Group's setter can later replace this group_id when it is given a UIParameter.
        Me._transaction.group_id = Data.DBCommon.GetGuid(Data.DBCommon.SystemItemGroups.ItemObject)
    End Sub

    Public Property InventoryNumber() As String Implements Economic.Objects.IMassaObject.InventoryNumber
        Get
            Return _transaction.inventory_number
        End Get
        Set(ByVal value As String)
            _transaction.inventory_number = value
        End Set
    End Property
    Public Property IsAtBalance() As Boolean Implements Economic.Objects.IMassaObject.IsAtBalance
        Get
            Return _transaction.at_balance
        End Get
        Set(ByVal value As System.Boolean)
            _transaction.at_balance = value
        End Set
    End Property

    Public Property IsAvailable() As Boolean Implements Economic.Objects.IMassaObject.IsAvailable
        Get
            Return _transaction.is_available
        End Get
        Set(ByVal value As Boolean)
            _transaction.is_available = value
        End Set
    End Property

    Public Property IsExclude() As Boolean Implements Economic.Objects.IMassaObject.IsExclude
        Get
            Return _transaction.item_exclude
        End Get
        Set(ByVal value As Boolean)
            _transaction.item_exclude = value
        End Set
    End Property

    Public Property PriceBalance() As Double Implements Economic.Objects.IMassaObject.PriceBalance
        Get
            Return _transaction.price_balance
        End Get
        Set(ByVal value As Double)
            _transaction.price_balance = value
        End Set
    End Property

    Public Property PriceEstimation() As Double Implements Economic.Objects.IMassaObject.PriceEstimation
        Get
            Return _transaction.price_estimation
        End Get
        Set(ByVal value As Double)
            _transaction.price_estimation = value
        End Set
    End Property

    Public Property PricePermanent() As Double Implements Economic.Objects.IMassaObject.PricePermanent
        Get
            Return _transaction.price_permanent
        End Get
        Set(ByVal value As Double)
            _transaction.price_permanent = value
        End Set
    End Property

    Public Property Quantity() As Nullable(Of Double) Implements Economic.Objects.IMassaObject.Quantity
        Get
            Return _transaction.quantity
        End Get
        Set(ByVal value As Nullable(Of Double))
            ' A null quantity is ignored, leaving the stored quantity unchanged rather than
            ' cleared.
            If value.HasValue Then
                _transaction.quantity = value.Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The unit is kept in the valuta column.
    ''' </summary>
    Public Property QuantityUnit() As String Implements Economic.Objects.IMassaObject.QuantityUnit
        Get
            Return _transaction.valuta
        End Get
        Set(ByVal value As String)
            _transaction.valuta = value
        End Set
    End Property

    Public Property PriceSold() As Double Implements Economic.Objects.IMassaObject.PriceSold
        Get
            Return _transaction.price_sold
        End Get
        Set(ByVal value As Double)
            _transaction.price_sold = value
            ' The price is stored whatever its sign, but only a positive price marks the item
            ' sold. Setting 0 after 100 stores 0, and item_sold stays True.
            If value > 0 Then
                _transaction.item_sold = True
            End If
        End Set
    End Property

    Public Property SoldContractNumber() As String Implements Economic.Objects.IMassaObject.SoldContractNumber
        Get
            Return _transaction.sold_contract_number()
        End Get
        Set(ByVal value As String)
            ' A null or empty number is ignored entirely, so neither the contract number nor the
            ' sold flag changes.
            If Not String.IsNullOrEmpty(value) AndAlso value.Length > 0 Then
                _transaction.sold_contract_number = value
                _transaction.item_sold = True
            End If
        End Set
    End Property

    Public Property SoldDate() As Nullable(Of Date) Implements Economic.Objects.IMassaObject.SoldDate
        Get
            Return _transaction.date_sold
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Nothing for Date is Date.MinValue, so any later date is accepted. The minimum date
            ' leaves date_sold and item_sold untouched.
            If value.HasValue AndAlso value.Value > Nothing Then
                _transaction.date_sold = value.Value
                _transaction.item_sold = True
            End If

        End Set
    End Property

    Public Property WriteOffDate() As Nullable(Of Date) Implements Economic.Objects.IMassaObject.WriteOffDate
        Get
            Return _transaction.write_off_date
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Same rule as SoldDate: a real date stores write_off_date and sets is_write_off,
            ' while a null or minimum date changes nothing.
            If value.HasValue AndAlso value.Value > Nothing Then
                _transaction.write_off_date = value.Value
                _transaction.is_write_off = True
            End If
        End Set
    End Property

    Public Property WriteOffReason() As String Implements Economic.Objects.IMassaObject.WriteOffReason
        Get
            Return _transaction.write_off_reason
        End Get
        Set(ByVal value As String)
            ' WriteOffReason and WriteOffDate each set is_write_off on their own, so either one
            ' alone marks the item written off.
            If Not String.IsNullOrEmpty(value) AndAlso value.Length > 0 Then
                _transaction.write_off_reason = value
                _transaction.is_write_off = True
            End If
        End Set
    End Property
    Public Property Claim() As Object Implements Economic.Objects.IMassaObject.Claim
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Property Group() As Object Implements Economic.Objects.IMassaObject.Group
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)
            ' The check uses GetType Is, so only an exact UIParameter passes, not a derived type.
            ' Any other value is dropped, and the getter never returns what was set.
            If Not value Is Nothing AndAlso value.GetType Is GetType(UIParameter) Then
                _transaction.group_id = CType(value, UIParameter).Id
            End If
        End Set
    End Property

    Public Property SubGroup() As Object Implements Economic.Objects.IMassaObject.SubGroup
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)
            If Not value Is Nothing AndAlso value.GetType Is GetType(UIParameter) Then
                ' Stores the parameter's Obj in the tag column. Like Group, it reads back as
                ' Nothing.
                _transaction.tag = CType(value, UIParameter).Obj
            End If
        End Set
    End Property

    Public Property MadeYear() As Nullable(Of Integer) Implements Economic.Objects.IMassaObject.MadeYear
        Get
            Return _transaction.made_year
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If value.HasValue Then
                ' Resets the year to 0, then converts the value to a string and parses it into a
                ' Short. For example, 2015 is stored as 2015, but 40000 is outside the Short
                ' range, TryParse fails and 0 remains. A null value leaves the year as it was.
                _transaction.made_year = 0
                Dim n As String = CType(value.Value, String)
                Short.TryParse(n, _transaction.made_year)
            End If
        End Set
    End Property
End Class
End Namespace
