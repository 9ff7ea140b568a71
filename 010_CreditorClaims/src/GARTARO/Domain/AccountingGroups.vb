Namespace GARTARO.Domain
''' <summary>
''' The accounting groups an account (Account.account_group) stands in: the manager's own money (0),
''' the debtor's main account (1), the cash (2), the pledge (3) and the deposits (4), as the data
''' layer sums them, and the special ES and OLS accounts of a debtor.
''' </summary>
Public Enum AccountingGroupsEnum
    ManagerAccount = 0
    Manager = 0
    DeptorAccount = 1
    MainAccount = 1
    Debtor = 1
    CashAccount = 2
    Makings = 2
    PledgeAccount = 3
    Mortgage = 3
    DepositAccount = 4
    Deposit = 4
    AccountER = 5
    AccountOLS = 6
End Enum

''' <summary>The accounts the accounting section opens from its menu.</summary>
Public Enum AccountType
    CashAccount
    DebtorAccount
    ManagerAccount
    DepositAccount
    PledgeAccount
End Enum
End Namespace
