''' <summary>
''' Read-only item shapes produced by the importers. IKmItem carries the common fields, and the
''' debtor, material and asset interfaces extend it. In non-debug builds these IKmItem-based
''' interfaces also inherit ICloneable.
''' </summary>
Public Interface IKmItem
#If DEBUG = 0 Then
    Inherits ICloneable
#End If

    ReadOnly Property InventoryNumber() As String

    ReadOnly Property Name() As String
    ReadOnly Property Count() As Double
    ReadOnly Property PriceBalance() As Double
    ReadOnly Property TypeKM() As typeKM
    ReadOnly Property CountUnit() As String

    ReadOnly Property Comment() As String

End Interface

Public Interface IKmItemDebtorDebt
    Inherits IKmItem
#If DEBUG = 0 Then
    Inherits ICloneable
#End If

    ReadOnly Property Adress() As String
    ReadOnly Property INN() As String
    ReadOnly Property DebtDate() As Date

End Interface

Public Interface IKmItemMaterial
    Inherits IKmItem
#If DEBUG = 0 Then
    Inherits ICloneable
#End If

    ReadOnly Property FullUnitName() As String


End Interface
''' <summary>
''' It does not inherit IKmItem or ICloneable, so a money item cannot be passed where an IKmItem is
''' expected.
''' </summary>
Public Interface IKmItemMoney


    ReadOnly Property MoneyType() As MoneyAccountType
    ReadOnly Property Valuta() As String

    ReadOnly Property BankAccount() As IBankAccountRefItem
    ReadOnly Property TypeAccount() As String

End Interface


Public Interface IKmItemOS
    Inherits IKmItem
#If DEBUG = 0 Then
    Inherits ICloneable
#End If

    ReadOnly Property IdentifierGroupOS() As String
    ReadOnly Property IdGroupOS() As Integer

    ReadOnly Property EndCost() As Double
    ReadOnly Property DateCreate() As Date
    ReadOnly Property ActualCount() As Integer
    ReadOnly Property ActualPrice() As Double

End Interface

Public Enum MoneyAccountType
    CASH = 0
    BANK = 1
    OTHER = 2
End Enum

''' <summary>
''' Each item reports one of these kinds through TypeKM. None is first, so it is the zero value of
''' the enum.
''' </summary>
Public Enum typeKM
    None
    OS
    Material
    Money
    DebtorDepts   'Счета к получению
    WorkInProcess   'Незавершенное производство
    NDS
End Enum
