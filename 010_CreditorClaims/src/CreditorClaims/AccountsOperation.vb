Namespace CreditorClaims
''' <summary>The requests to banks about the debtor's accounts that the account tab of DebtorPropertiesForm prepares (PacketRequestBankForm takes the number).</summary>
Public Enum AccountsOperation
    None = 0
    GetState = 1
    GetUnknownAccounts = 2
    CloseAddAccounts = 3
    BlockAccounts = 4
    CloseUnknownAccounts = 5
    BlockUnknownAccounts = 6
    AboutClosedAccounts = 7
End Enum
End Namespace
