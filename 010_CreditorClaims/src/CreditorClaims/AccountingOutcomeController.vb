Namespace CreditorClaims
''' <summary>The controller of the accounting section's list of the outcomes: the accounting commands of AccountingAllController.</summary>
Public Class AccountingOutcomeController
    Inherits AccountingAllController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        SectionName = "Расходы"
    End Sub

    Public Shared Shadows Sub CreateInstance(ByVal view As IView)
        AccountingAllControllerInstance = New AccountingOutcomeController(view)
    End Sub
End Class
End Namespace
