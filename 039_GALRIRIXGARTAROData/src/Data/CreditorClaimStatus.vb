Namespace GALRIRIX.GARTARO.Data

    ''' <summary>CreditorClaim.status: 1 marks a claim excluded from the procedure's registry (no status: a claim of it).</summary>
    Public Enum CreditorClaimStatus
        ExcludeFromProcRegistry = 1
    End Enum

End Namespace
