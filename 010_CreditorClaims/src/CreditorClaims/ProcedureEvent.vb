Namespace CreditorClaims
''' <summary>
''' What the procedure form did last (ManagerProcedureForm.LastCommand); its callers refresh the
''' procedure list and the program's state by it.
''' </summary>
Public Enum ProcedureEvent
    None
    MoveProcedure
    ProcedureDelete
    DeptorChanged
    PacketRequest
    ActionReplacement
End Enum
End Namespace
