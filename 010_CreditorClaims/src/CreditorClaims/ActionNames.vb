' Defines fixed command name strings as constants, so code that issues a command and code that
' handles it can share one spelling instead of repeating literals.
Namespace CreditorClaims
Public NotInheritable Class ActionNames
    Public Const NewActionCommand As String = "NewAction"
    Public Const NewTemplateDocCommand As String = "NewTemplateDoc"
    Public Const AddDocCommand As String = "AddDoc"
    Public Const ShowDocumentCommand As String = "ShowDocument"
    Public Const ShowActionCommand As String = "ShowAction"
    Public Const DeleteActionCommand As String = "DeleteAction"
    Public Const DeleteDocCommand As String = "DeleteDoc"
    Public Const PrintPlanCommand As String = "PrintPlan"
    Public Const DoneCommand As String = "Done"
End Class
End Namespace
