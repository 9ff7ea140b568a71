' Groups four string constants that name document actions, for code that identifies actions by
' these strings.
Namespace CreditorClaims


Public NotInheritable Class DocumentActions
    Public Const NewTemplateDocAction As String = "NewTemplateDoc"
    Public Const DeleteDocAction As String = "DeleteDoc"
    Public Const ShowDocumentAction As String = "ShowDocument"
    Public Const PrintPlanAction As String = "PrintPlan"
End Class

End Namespace
