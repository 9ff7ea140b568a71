Namespace CreditorClaims
''' <summary>The message types (codes) and court decision types the type chooser offers for a procedure type: those the program prepares itself (implemented) and those that fit the procedure (actual).</summary>
Public Class EfrsbMessageTypeSettings
    Public Property ShowOnlyActual As Boolean
    Public Property CurrentProcedureName As String
    Public Property implemented As String()
    Public Property actual As String()
    Public Property implemented_decision_type As String()
    Public Property actual_decision_type As String()
End Class
End Namespace
