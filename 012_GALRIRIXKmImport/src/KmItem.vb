''' <summary>
''' The records the inventory parsers fill from a sheet row; the importers of 002 read them
''' through the IKmItem interfaces.
''' </summary>
Public MustInherit Class KmItem
    Implements IKmItem, ICloneable

    ''' <summary>
    ''' The text properties start as String.Empty, so a parser that fills only some of them leaves
    ''' the rest empty rather than Nothing. Count, PriceBalance and the other numbers start at 0.
    ''' </summary>
    Public Property InventoryNumber As String = String.Empty Implements IKmItem.InventoryNumber
    Public Property Name As String = String.Empty Implements IKmItem.Name
    Public Property Count As Double Implements IKmItem.Count
    Public Property PriceBalance As Double Implements IKmItem.PriceBalance
    Public Property CountUnit As String = String.Empty Implements IKmItem.CountUnit
    Public Property Comment As String = String.Empty Implements IKmItem.Comment
    ''' <summary>
    ''' Each subclass returns one fixed kind, so a caller holding only an IKmItem can branch on it
    ''' without testing the type.
    ''' </summary>
    Public MustOverride ReadOnly Property TypeKM As typeKM Implements IKmItem.TypeKM

    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone keeps the runtime type, so cloning a KmItemOS gives a KmItemOS. The copy
        ' is shallow, but every property is a string, number or date, so editing the copy leaves
        ' the original unchanged.
        Return MemberwiseClone()
    End Function
End Class

Public Class KmItemOS
    Inherits KmItem
    Implements IKmItemOS

    Public Property IdentifierGroupOS As String = String.Empty Implements IKmItemOS.IdentifierGroupOS
    Public Property IdGroupOS As Integer Implements IKmItemOS.IdGroupOS
    Public Property EndCost As Double Implements IKmItemOS.EndCost
    Public Property DateCreate As Date Implements IKmItemOS.DateCreate
    Public Property ActualCount As Integer Implements IKmItemOS.ActualCount
    Public Property ActualPrice As Double Implements IKmItemOS.ActualPrice

    Public Overrides ReadOnly Property TypeKM As typeKM
        Get
            Return typeKM.OS
        End Get
    End Property
End Class

Public Class KmItemMaterial
    Inherits KmItem
    Implements IKmItemMaterial

    Public Property FullUnitName As String = String.Empty Implements IKmItemMaterial.FullUnitName
    ''' <summary>
    ''' Not mapped to IKmItemMaterial, so importers working through the interface don't see it; only
    ''' code holding a KmItemMaterial reads it.
    ''' </summary>
    Public Property PricePermanent As Double

    Public Overrides ReadOnly Property TypeKM As typeKM
        Get
            Return typeKM.Material
        End Get
    End Property
End Class

Public Class KmItemDebtorDebt
    Inherits KmItem
    Implements IKmItemDebtorDebt

    Public Property Adress As String = String.Empty Implements IKmItemDebtorDebt.Adress
    Public Property INN As String = String.Empty Implements IKmItemDebtorDebt.INN
    Public Property DebtDate As Date Implements IKmItemDebtorDebt.DebtDate

    Public Overrides ReadOnly Property TypeKM As typeKM
        Get
            Return typeKM.DebtorDepts
        End Get
    End Property
End Class
