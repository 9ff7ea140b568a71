Namespace CreditorClaims
''' <summary>
''' Which of the manager's addresses an envelope goes out from. The pages pass it as a number, -1
''' (the default) when they name none.
''' </summary>
Public Enum AddressKind
    DefaultAddress = -1
    LegalAddress = 0
    HomeAddress = 1
    ReporterAddress = 2
End Enum
End Namespace
