Namespace GARTARO.Data.CS.Account.Model
''' <summary>
''' The purpose of a debtor's bank account (DeptorAccount.account_type), numbered as the accounting
''' group it feeds (Account.account_group).
''' </summary>
Public Enum AccountTypeEnum
    ''' <summary>The pledge account ("Залоговый").</summary>
    DepositAccount = 3
End Enum
End Namespace
