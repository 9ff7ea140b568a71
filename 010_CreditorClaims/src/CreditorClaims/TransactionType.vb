Namespace CreditorClaims
''' <summary>The kind of a money transaction (AccountTransaction.transaction_type).</summary>
Public Enum TransactionType As Short
    Outcome = 2
End Enum
End Namespace
