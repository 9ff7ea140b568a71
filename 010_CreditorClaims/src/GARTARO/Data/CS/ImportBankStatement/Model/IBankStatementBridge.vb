Namespace GARTARO.Data.CS.ImportBankStatement.Model
''' <summary>What the bank statement import asks of the program: its claim and contact forms.</summary>
Public Interface IBankStatementBridge
    Sub OpenCurrentClaimFormReadOnly(ProcedureID As Guid, claimId As Guid, Optional Owner As Form = Nothing)
    Sub OpenContactFormReadOnly(ContactID As Guid, Optional Owner As Form = Nothing)
    ''' <summary>Lets the user choose a contact; Guid.Empty when none is chosen.</summary>
    Function OpenContactForm() As Guid
End Interface
End Namespace
