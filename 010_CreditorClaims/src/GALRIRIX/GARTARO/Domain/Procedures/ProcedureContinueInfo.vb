Namespace GALRIRIX.GARTARO.Domain.Procedures
''' <summary>
''' One extension of a procedure in its history (procedure_continue_history_json): the date the
''' procedure is extended to and the date of the court document that extended it, when known.
''' </summary>
Public Class ProcedureContinueInfo
    Public Property ProcedureContinueDate As Date = Date.Today

    Public Property CourtDocDate As Date?
End Class
End Namespace
