' Shows creditor registry lines in a grid, giving the base RegistryBuildingsContentControl its
' grid name and default column layout. The controller comes from the shared
' RegistryCreditorBuildingsController instance. CurrentState builds a new
' RegistryCreditorBuildingsState for this view, and ContentViewState casts the inherited State to
' that type.
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
''' <summary>The registry of premises listed by creditor (section RegistryCreditorBuildingsSection).</summary>
Public Class RegistryCreditorBuildingsContentControl
    Inherits RegistryBuildingsContentControl

    Public Const GridNameText As String = "RegistryCreditorBuildings grid"

    ''' <summary>
    ''' Only the number_line column is given a sort direction, which is ascending.
    ''' </summary>
    Private Shared DefaultColumnsList As ColumnInfo() =
        {
            New ColumnInfo("number_line", "№", 40, True, True, GridColumnTypes.Int32, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("_creditor_no", "№ кредитора", 60, True, False),
            New ColumnInfo("_name", "Кредитор", 300, True, True),
            New ColumnInfo("_claim_sum", "Размер, руб.", 150, True, True, GridColumnTypes.Currency),
            New ColumnInfo("_paid_sum", "Погашено, руб.", 120, True, False, GridColumnTypes.Currency),
            New ColumnInfo("_sum_rest", "Не погашено, руб.", 120, True, False, GridColumnTypes.Currency),
            New ColumnInfo("date_in", "Дата включения", 100, True, True, GridColumnTypes.DateTime),
            New ColumnInfo("note", "Отметки", 150, True, False)
        }

    Public Sub New()
        MyBase.New(GridNameText, DefaultColumnsList)
    End Sub

    Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
        Get
            ' The getter never reads back what the setter stores. It always returns the shared
            ' controller instance.
            Return RegistryCreditorBuildingsController.RegistryCreditorBuildingsControllerInstance
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New RegistryCreditorBuildingsState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            ' If State holds an object of another type, this CType cast throws.
            Return CType(State, RegistryCreditorBuildingsState)
        End Get
    End Property
End Class
End Namespace
