' Shows the selected procedure's incomes with the shared single-amount columns. The rows come from
' AccountTransactionBO.GetIncome and are filtered by period in AccountingListState.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The incomes of the procedure.</summary>
Public Class AccountingIncomeContentControl
    Inherits AccountingListView

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            ' The loader runs lazily, when the state's DataSource is first read.
            Return New AccountingListState(Me, Function(manProcId) AccountTransactionBO.GetIncome(manProcId).AccountingIncome)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return AmountColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "AccountingIncome grid"
        End Get
    End Property
End Class
End Namespace
