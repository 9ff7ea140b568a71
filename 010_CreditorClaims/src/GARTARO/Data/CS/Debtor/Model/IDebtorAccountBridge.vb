Namespace GARTARO.Data.CS.Debtor.Model
''' <summary>What the debtor's account dialog (FormDebtorAccount) asks of the program.</summary>
Public Interface IDebtorAccountBridge
    ''' <summary>Shows the bank's contact card (a new one for Guid.Empty); the bank after OK, else Nothing.</summary>
    Function OpenBankContactProps(ByVal contactId As Guid) As Global.GALRIRIX.GARTARO.Domain.Bank.BankInfo
    Sub SendDatamartStatistics(ByVal section As Global.Interop.Datamart.DMStatisticSections)
    Sub SendGoogleAnalitics(ByVal item As String)
End Interface
End Namespace
