' The base registry control gets its grid name and eight default columns from here. The view is
' tied to RegistryClaimBuildingsController and RegistryClaimBuildingsState. Each read of
' CurrentState makes a new state bound to this view, while ContentViewState casts the base State
' to that type.
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
''' <summary>The registry of premises listed by claim (section RegistryClaimBuildingsSection).</summary>
Public Class RegistryClaimBuildingsContentControl
    Inherits RegistryBuildingsContentControl

    Public Const GridNameText As String = "RegistryClaimBuildings grid"

    ''' <summary>
    ''' Only number_line has a default sort, ascending on an integer column, so rows follow their
    ''' line number. The money columns use the Currency type and the inclusion date uses DateTime.
    ''' </summary>
    Private Shared DefaultColumnsList As ColumnInfo() =
        {
            New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.Int32, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("claim_no", "№ требования", 60, True, False),
            New ColumnInfo("_name", "Кредитор", 250, True, True),
            New ColumnInfo("building_info", "Жилое помещение", 250, True, True),
            New ColumnInfo("building_sum", "Уплачено застройщику", 150, True, True, GridColumnTypes.Currency),
            New ColumnInfo("building_rest", "Размер неисполненных обязательств", 150, True, True, GridColumnTypes.Currency),
            New ColumnInfo("date_in", "Дата включения", 100, True, True, GridColumnTypes.DateTime),
            New ColumnInfo("note", "Отметки", 150, True, False)
        }

    Public Sub New()
        MyBase.New(GridNameText, DefaultColumnsList)
    End Sub

    Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
        Get
            ' The controller's shared, last-created instance is always returned here, whatever the
            ' setter stored on the base.
            Return RegistryClaimBuildingsController.RegistryClaimBuildingsControllerInstance
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New RegistryClaimBuildingsState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            ' The cast assumes State holds a RegistryClaimBuildingsState, which is the type
            ' CurrentState creates.
            Return CType(State, RegistryClaimBuildingsState)
        End Get
    End Property
End Class
End Namespace
