' What the licence of this start (StartupModule.PendingConfig) lets be done with the procedures.
Namespace CreditorClaims
Partial Friend Class LicenseChecker

    ''' <summary>The state of a procedure under the licence of this start: read-only without a licence or with an expired one, a warning when the support has expired.</summary>
    Friend Shared Function GetProcedureState(ByVal manProcId As Guid) As ValidationState
        Dim config = StartupModule.PendingConfig
        If config Is Nothing OrElse config.IsExpired Then Return ValidationState.ReadOnlyState
        If config.IsSupportExpired Then Return ValidationState.WarningState
        Return ValidationState.Valid
    End Function

    Friend Shared Function GetState(ByVal manProcId As Guid) As ValidationState
        Return GetProcedureState(manProcId)
    End Function

    Friend Shared Function A(ByVal manProcId As Guid) As ValidationState
        Return GetProcedureState(manProcId)
    End Function

    ''' <summary>Whether a procedure may be changed (imported into): the same state.</summary>
    Friend Shared Function IsProcedureChanged(ByVal manProcId As Guid) As ValidationState
        Return GetProcedureState(manProcId)
    End Function

    ''' <summary>The licence of this start is a trial one.</summary>
    Friend Shared Function IsTrial() As Boolean
        Return StartupModule.PendingConfig IsNot Nothing AndAlso StartupModule.PendingConfig.IsTrial
    End Function

    ''' <summary>The trial has run out: its work is locked.</summary>
    Friend Shared Function IsTrialLocked() As Boolean
        Return IsTrial() AndAlso GartaroState.MaxTrialDate < DateTime.Now
    End Function

    ''' <summary>Restricted work: no licence, an expired one or a trial.</summary>
    Friend Shared Function IsRestricted() As Boolean
        Return StartupModule.PendingConfig Is Nothing OrElse StartupModule.PendingConfig.IsExpired OrElse IsTrial()
    End Function

    Friend Shared Function IsImportDisabled() As Boolean
        Return IsRestricted()
    End Function

End Class
End Namespace
