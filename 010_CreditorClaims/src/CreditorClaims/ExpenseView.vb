Namespace CreditorClaims
''' <summary>
''' The view of the budget's expenses (BudgetSettings): the list of them (ExpenseListControl) and the
''' state of the row picked in it (ExpenseState).
''' </summary>
Public Class ExpenseView
    Inherits UserControl
    Implements GALRIRIX.Common.UI.Base.IView

    Public ReadOnly ListControl As New ExpenseListControl With {.Dock = DockStyle.Fill}

    Public Property Controller As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
    Public Property State As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State

    Public Sub New()
        Controls.Add(ListControl)
        State = New ExpenseState(Me)
    End Sub
End Class
End Namespace
