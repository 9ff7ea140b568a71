Namespace GARTARO.Data.CS.ImportBankAccount.Validation
''' <summary>How an imported account fared in the check: to be added, with wrong data, or already among the debtor's accounts.</summary>
Public Enum ValidationStatus
    Correct
    Invalid
    Duplicate
End Enum
End Namespace
