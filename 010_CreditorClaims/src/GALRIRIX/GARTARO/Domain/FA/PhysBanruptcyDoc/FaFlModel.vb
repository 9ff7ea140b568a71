Namespace GALRIRIX.GARTARO.Domain.FA.PhysBanruptcyDoc
''' <summary>What the financial analysis page of a citizen debtor is filled with (JSON): every part the reporter collects.</summary>
Public Class FaFlModel
    Public Property highlightReplacement As Boolean
    Public Property Manager As ManagerModel
    Public Property Contacts As ContactModel
    Public Property ManProc As ManProcModel
    Public Property Debtor As DebtorModel
    Public Property Accounts As List(Of AccountsModel)
    Public Property Assembly As Object
    Public Property Creditors As List(Of CreditorClaimFafLmodel)
    Public Property ItemsListModel As List(Of ItemsListModel)
    Public Property RequestItemList As List(Of RequestItemModel)
    Public Property PersonalItemsGroup As List(Of GALRIRIX.GARTARO.Domain.PersonalProperty.PersonalPropertyGroup)
    Public Property PersonalItems As Object
End Class
End Namespace
