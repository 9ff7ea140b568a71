Namespace CreditorClaims
''' <summary>The state of the action templates window: the program's state with the window whose template pages it steps through.</summary>
Public Class FormState
    Inherits GartaroState

    Public Property FormActionTemplate As ProcedureTemplateForm

    Public Sub New(ByVal view As ProcedureTemplateForm)
        MyBase.New(view)
        FormActionTemplate = view
    End Sub
End Class
End Namespace
