' Defines the grid section that lists financial analyses. It has a fixed column set and no default
' grouping, keeps its view state as a FinanalizState, and sends control requests to the shared
' FinancialAnalysisHost instance.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims

Namespace Cases
''' <summary>The grid of the procedure's financial analyses: name, period and refinancing rate.</summary>
Public Class FinancialAnalysisControl
    Inherits GridSectionControl

    ''' <summary>
    ''' This array is shared by every instance, and DefaultColumns returns it as is. Only
    ''' date_created carries a sort, descending, so the newest analyses list first.
    ''' </summary>
    Private Shared ReadOnly _defaultColumns As ColumnInfo() = {
        New ColumnInfo("name", "Наименование", 250, True, True),
        New ColumnInfo("date_start", "Начало периода", 100, True, True, GridColumnTypes.Date),
        New ColumnInfo("date_finish", "Конец периода", 100, True, True, GridColumnTypes.Date),
        New ColumnInfo("rate_percent", "Ставка рефинансирования", 100, True, True, GridColumnTypes.Decimal),
        New ColumnInfo("date_created", "Создан", 100, True, True, GridColumnTypes.Date, Xceed.Grid.SortDirection.Descending, 0)}

    Public Overrides Property Controller As IController
        Get
            ' The getter ignores whatever was set and always returns the shared host instance; the
            ' setter only passes the value on to the base class.
            Return FinancialAnalysisHost.FinancialAnalysisHostInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            ' Each read builds a new FinanalizState over this control.
            Return New FinanalizState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            ' DirectCast throws if State holds any type other than FinanalizState.
            Return DirectCast(Me.State, FinanalizState)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As IList
        Get
            ' An empty array means the grid starts with no grouping.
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
            Return "FinancialAnalysis grid"
        End Get
    End Property
End Class
End Namespace
