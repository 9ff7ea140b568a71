Namespace GALRIRIX.GARTARO.Data.BO
''' <summary>
''' The grids whose filters the user keeps: the name of the member is the type under which
''' UserFilter stores the user's own filters of that grid.
''' </summary>
Public Enum GARTAROFilterTypes
    RegistryCreditor
    CreditorClaimFilter
    FilterRegistryCurent
    Реестр
    Accounting
    MailIn
    MailOut
    MailRegistry
    MailAgreement
    MailOrder
    MailOther
End Enum
End Namespace
