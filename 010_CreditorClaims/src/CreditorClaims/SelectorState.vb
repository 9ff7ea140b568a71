Namespace CreditorClaims
''' <summary>The state of the debtor selector: the grid's current row (CurrentRow) and the debtor and procedure chosen from it.</summary>
Public Class SelectorState
    Inherits BaseState

    Public CurrentRow As Xceed.Grid.DataRow
    Public DebtorID As Guid = Guid.Empty
    Public ProcedureID As Guid = Guid.Empty

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
