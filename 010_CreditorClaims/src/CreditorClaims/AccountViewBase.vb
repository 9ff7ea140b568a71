Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' The state of the accounting section's grids. AccountingAccount is the account the section's
''' operations are entered on (Guid.Empty: none chosen, the forms ask for it).
''' </summary>
Public Class AccountViewBase
    Inherits GridViewState

    Public Shared AccountingAccount As Guid = Guid.Empty

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

End Class
End Namespace
