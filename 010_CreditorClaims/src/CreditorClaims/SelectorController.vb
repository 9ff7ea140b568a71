Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' The controller of the debtor selector (DeptorSelectorForm): its toolbar (ToolbarActions: the search box
''' keyed "Search") and the choice of the current row's debtor and procedure (BEnter, DClick).
''' </summary>
Public Class SelectorController
    Inherits GARTAROBaseController

    Public ToolbarActions() As Action = New Action() {New Action("Search", "Поиск", "", ActionTypes.TextBox)}

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides Sub DoCommand(ByVal command As String)
        Dim state = DirectCast(View.State, SelectorState)
        Select Case command
            Case "BEnter", "DClick"
                If state.CurrentRow Is Nothing Then Return
                state.DebtorID = DirectCast(state.CurrentRow.Cells("deptor_id").Value, Guid)
                state.ProcedureID = DirectCast(state.CurrentRow.Cells("procedure_id").Value, Guid)
            Case Else
                MyBase.DoCommand(command)
        End Select
    End Sub
End Class
End Namespace
