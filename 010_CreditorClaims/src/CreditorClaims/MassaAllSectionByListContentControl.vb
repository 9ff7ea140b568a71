Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>The grid of the estate's items as one list: number, name, inventory number, quantity, prices and group.</summary>
Public Class MassaAllSectionByListContentControl
    Inherits GridSectionControl

    Private Shared ReadOnly _defaultColumns As ColumnInfo() = {
        New ColumnInfo("item_number", "Номер", 50, True, True, Xceed.Grid.SortDirection.Ascending, 0),
        New ColumnInfo("name", "Наименование", 250, True, True),
        New ColumnInfo("inventory_number", "Инвентарный номер", 100, True, True),
        New ColumnInfo("quantity", "Количество", 80, True, True, GridColumnTypes.Decimal),
        New ColumnInfo("price_balance", "Балансовая стоимость", 120, True, True, GridColumnTypes.Decimal),
        New ColumnInfo("price_estimation", "Рыночная стоимость", 120, True, True, GridColumnTypes.Decimal),
        New ColumnInfo("g_name", "Группа", 200, True, True)}

    Public Overrides Property Controller As IController
        Get
            Return ItemController.MassaAllControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New ItemListState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return DirectCast(Me.State, ItemListState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return New GroupingInfo() {}
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return _defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "MassaAllByList grid"
        End Get
    End Property
End Class
End Namespace
