' Lists every transaction of the selected procedure in one grid, with incomes and outcomes in
' separate columns. The rows come from AccountTransactionBO.GetAll through AccountingListState,
' which trims them to the period of the user's filter.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>All the money transactions of the procedure, incomes and outcomes apart.</summary>
Public Class AccountingAllContentControl
    Inherits AccountingListView

    ''' <summary>
    ''' The date column sorts descending, so the newest operations come first.
    ''' </summary>
    Private Shared ReadOnly m_defaultColumns As ColumnInfo() = {
        New ColumnInfo("transaction_date", "Дата", 100, True, True, GridColumnTypes.DateTime, Xceed.Grid.SortDirection.Descending, 0),
        New ColumnInfo("account_name", "Учётная группа", 150, True, True),
        New ColumnInfo("income", "Поступление, руб.", 120, True, True, GridColumnTypes.Money),
        New ColumnInfo("outcome", "Расход, руб.", 120, True, True, GridColumnTypes.Money),
        New ColumnInfo("payer", "Контрагент", 250, True, True),
        New ColumnInfo("category", "Категория", 200, True, True),
        New ColumnInfo("notes", "Примечание", 250, True, True)}

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            ' Each read builds a fresh state. Its DataSource calls this loader with the current
            ' procedure id only on first use.
            Return New AccountingListState(Me, Function(manProcId) AccountTransactionBO.GetAll(manProcId, Guid.Empty, False).AccountingAll)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return m_defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "AccountingAll grid"
        End Get
    End Property
End Class
End Namespace
