Namespace GALRIRIX.GARTARO.CaseBook
''' <summary>How a data exchange run shown by DataTransferForm ended.</summary>
Public Enum DataTransferResult
    None
    Success
    [Error]
    Cancelled
End Enum
End Namespace
