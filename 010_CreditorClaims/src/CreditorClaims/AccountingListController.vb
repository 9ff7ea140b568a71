Namespace CreditorClaims
''' <summary>The controller of the accounting section's list of all the operations: the accounting commands of AccountingAllController.</summary>
Public Class AccountingListController
    Inherits AccountingAllController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        SectionName = "Все операции"
    End Sub

    Public Shared Shadows Sub CreateInstance(ByVal view As IView)
        AccountingAllControllerInstance = New AccountingListController(view)
    End Sub
End Class
End Namespace
