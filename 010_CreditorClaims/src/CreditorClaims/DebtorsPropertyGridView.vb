' Defines the grid section for the debtor's property list. It gives the GridSectionControl base a
' fixed column set, two grouping options and a grid name, and it routes commands to a shared
' controller instance. State is exposed in two ways: CurrentState builds a new
' DebtorsPropertyState bound to this grid, while ContentViewState returns the State the base
' already holds, cast to that type.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' Модель грида делового имущества. 
''' </summary>
''' <remarks></remarks>
Public Class DebtorsPropertyGridView
    Inherits GridSectionControl

#Region ": Константы сортировки, группировки и отображаемых столбцов :"
    ''' <summary>
    ''' Список группировок грида делового имущества.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _defaultGroups As GroupingInfo() = New GroupingInfo() {New GroupingInfo("По имуществу", "PropName"), _
                                                                     New GroupingInfo("По третьему лицу", "PropOwner")}

    ''' <summary>
    ''' Список отображаемых столбцов и их настройки
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared _defaultColumns As ColumnInfo() = New ColumnInfo() { _
                                                                        New ColumnInfo("PropNumber", "Номер", 50, True, True, Xceed.Grid.SortDirection.Ascending, 0) _
                                                                        , New ColumnInfo("PropName", "Имущество", 250, True, True) _
                                                                        , New ColumnInfo("PropOwner", "В пользовании", 250, True, True) _
                                                                        , New ColumnInfo("PropPriceEstimation", "Рыночная стоимость", 120, True, True, GridColumnTypes.Decimal) _
                                                                        , New ColumnInfo("PropNote", "Примечание", 200, True, True) _
                                                                        , New ColumnInfo("PropPricePermanent", "Остаточная стоимость", 120, True, False, GridColumnTypes.Decimal) _
                                                                        , New ColumnInfo("PropPriceBalance", "Первоначальная стоимость", 120, True, False, GridColumnTypes.Decimal)}
#End Region

    ''' <summary>
    ''' The getter ignores whatever the setter stored and always returns the shared
    ''' MassaDeptorsPropertyController instance, so assigning a different controller changes only
    ''' the base-class value.
    ''' </summary>
    Public Overrides Property Controller As IController
        Get
            Return MassaDeptorsPropertyController.DebtorsPropertyControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    ''' <summary>
    ''' Each read creates a new DebtorsPropertyState for this grid rather than returning a cached
    ''' object.
    ''' </summary>
    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New DebtorsPropertyState(Me)
        End Get
    End Property

    ''' <summary>
    ''' DirectCast throws InvalidCastException if the base State holds any object that is not a
    ''' DebtorsPropertyState.
    ''' </summary>
    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return DirectCast(Me.State, DebtorsPropertyState)
        End Get
    End Property

    ''' <summary>
    ''' Both default lists are shared arrays, so every grid instance returns the same array objects.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            Return _defaultGroups
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As IList
        Get
            Return _defaultColumns
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "DebtorsProperty grid"
        End Get
    End Property

End Class
End Namespace
