Namespace GARTARO.Data.CS.ProcedureRegister.Model
    ''' <summary>
    ''' The records a procedure's registration made (its manager's procedure, manager and debtor)
    ''' and how the registration ended: finished, or to go on in the older procedure form.
    ''' </summary>
    Public Class TempRecordsContainer
        Public Property ManProcId As Guid
        Public Property ManagerId As Guid
        Public Property DebtorId As Guid
        Public Property IsRegisterFinished As Boolean
        Public Property IsUseOldForm As Boolean
    End Class
End Namespace
