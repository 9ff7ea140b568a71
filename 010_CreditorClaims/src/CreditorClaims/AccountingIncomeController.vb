Namespace CreditorClaims
''' <summary>The controller of the accounting section's list of the incomes: the accounting commands of AccountingAllController.</summary>
Public Class AccountingIncomeController
    Inherits AccountingAllController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        SectionName = "Доходы"
    End Sub

    Public Shared Shadows Sub CreateInstance(ByVal view As IView)
        AccountingAllControllerInstance = New AccountingIncomeController(view)
    End Sub
End Class
End Namespace
