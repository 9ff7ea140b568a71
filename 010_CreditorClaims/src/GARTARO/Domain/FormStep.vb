Namespace GARTARO.Domain
''' <summary>How the form that saves a procedure being registered ended.</summary>
Public Enum FormStep
    None
    Cancel
    BackToSelectProcedure
    RegisterProcedure
End Enum
End Namespace
