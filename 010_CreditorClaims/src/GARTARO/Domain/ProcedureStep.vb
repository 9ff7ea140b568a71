Namespace GARTARO.Domain
''' <summary>How the data exchange settings of a procedure being registered ended (ProcedureExchangeForm).</summary>
Public Enum ProcedureStep
    ''' <summary>The form was closed, or the procedure is kept without an exchange.</summary>
    None
    StartProcedureRegister
    SkipExchange
    BackToSelectProcedure
End Enum
End Namespace
