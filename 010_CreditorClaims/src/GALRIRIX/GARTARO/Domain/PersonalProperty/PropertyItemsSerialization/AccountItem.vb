Namespace GALRIRIX.GARTARO.Domain.PersonalProperty.PropertyItemsSerialization
''' <summary>Money: a bank account (AccountItemSubGroup 0, with bank, number, opening date and form) or cash (1); its currency and balance.</summary>
Public Class AccountItem
    Inherits PropertyItem

    Public Property AccountNumber As String
    Public Property DateOpening As String
    Public Property AccountItemSubGroup As Integer
    Public Property CurrencyName As String
    Public Property Balance As String
End Class
End Namespace
