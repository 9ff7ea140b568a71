Namespace CreditorClaims
''' <summary>
''' The state of a debtor's bank card; DebtorBankCard.card_status holds its number as text, and
''' the card page sends it as cardStatus.
''' </summary>
Public Enum CardStatus
    ACTIVE = 0
    SUSPENDED_TEMPORARILY_WITHOUT_EXCLUSION = 1
    SUSPENDED_TEMPORARILY_WITH_BLOKING = 2
End Enum
End Namespace
