Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Domain.Debtor.BankAccount

Namespace GARTARO.Data.CS.ImportBankAccount
''' <summary>
''' Finds the bank of each imported account among the program's contacts, by BIK and else by name.
''' The bank directory service (serviceUrl), which knows the liquidated banks, is not reached from
''' here, so DebtorBankAccount.IsBankLiquidated stays False.
''' </summary>
Public Class BankRecognition

    Private ReadOnly _serviceUrl As String

    Public Sub New(ByVal serviceUrl As String)
        _serviceUrl = serviceUrl
    End Sub

    Public Sub RecognizeAndFillBanks(ByVal accounts As IEnumerable(Of DebtorBankAccount))
        For Each account As DebtorBankAccount In accounts.Where(Function(a) String.IsNullOrEmpty(a.BankContactId))
            Dim banks = BO.ContactBO.GetByBankBik(account.BankBik)
            If banks.Contact.Count = 0 AndAlso Not String.IsNullOrWhiteSpace(account.BankName) Then banks = BO.ContactBO.ExistsByName(account.BankName)
            If banks.Contact.Count = 0 Then Continue For
            account.BankContactId = banks.Contact(0).contact_id.ToString()
            account.BankName = DBCommon.StringDBValue(banks.Contact(0), "lastname")
        Next
    End Sub

End Class
End Namespace
