' Shows registry object buildings in a legend grid with five columns: number, name, address,
' amount paid and outstanding obligations. The base LegendGridForm reads this grid's fixed
' columns, single grouping option, name and group column through overridden properties. Every
' instance reports the same shared buildings controller. View state is read back from the base
' State as a RegistryBuildingsViewState, while CurrentState builds a new one from this form.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.UIBase.Lookup.Report

Namespace CreditorClaims
Public Class RegistryBuildingsGrid
    Inherits LegendGridForm

    ''' <summary>
    ''' GridName returns this constant, so the shared text and the instance name always match.
    ''' </summary>
    Public Const GridNameText As String = "RegistryObjectBuildings grid"

    ''' <summary>
    ''' Rows sort ascending by number.
    ''' </summary>
    Private Shared DefaultColumnsListRegistryObjectBuildings As ColumnInfo() =
        {
            New ColumnInfo("number", "№", 30, True, True, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("name", "Наименование", 300, True, True),
            New ColumnInfo("fulladdress", "Адрес", 480, True, True),
            New ColumnInfo("building_sum", "Уплачено застройщику", 300, True, True, GridColumnTypes.NumericMask),
            New ColumnInfo("building_rest", "Размер неисполненных обязательств", 300, True, True, GridColumnTypes.NumericMask)
        }

    ''' <summary>
    ''' Only one grouping choice is offered, so rows stay in one ungrouped list.
    ''' </summary>
    Private Shared DefaultGroupsListRegistryObjectBuildings As GroupingInfo() =
        {
            New GroupingInfo("Одним списком", "WithoutGroupingSettings")
        }

    Public Sub New()
        MyBase.New(False)
    End Sub

	Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
		Get
			' Always returns the shared controller. A value passed to the setter goes to the base
			' class and is never read back here.
			Return RegistryObjectBuildingsControllers.RegistryObjectBuildingsControllerInstance
		End Get
		Set(value As GALRIRIX.Common.UI.Base.IController)
			MyBase.Controller = value
		End Set
	End Property

	Protected Overrides ReadOnly Property CurrentState As GridViewState
		Get
			' A new state object is built on every read.
			Return New RegistryBuildingsViewState(Me)
		End Get
	End Property

	Public Overrides ReadOnly Property ContentViewState As GridViewState
		Get
			' Uses the same cast as MyContentViewState, so it fails the same way when State holds
			' another type.
			Return MyContentViewState
		End Get
	End Property

	Public Overrides ReadOnly Property DefaultColumns As IList
		Get
			' Returns the shared array itself, so all instances share the same ColumnInfo objects.
			Return DefaultColumnsListRegistryObjectBuildings
		End Get
	End Property
	Public Overrides ReadOnly Property DefaultGroupColumn As String
		Get
			Return "_queueString"
		End Get
	End Property
	Public Overrides ReadOnly Property GridName As String
		Get
			Return GridNameText
		End Get
	End Property

	Public Overrides ReadOnly Property DefaultGroups As IList
		Get
			Return DefaultGroupsListRegistryObjectBuildings
		End Get
	End Property

    Private ReadOnly Property MyContentViewState As RegistryBuildingsViewState
        Get
            ' Throws InvalidCastException if State holds any other state type.
            Return CType(State, RegistryBuildingsViewState)
        End Get
    End Property

	Protected Overrides Sub InitView()
		' Adds nothing beyond the base setup.
		MyBase.InitView()
	End Sub

	Public Overrides Sub LoadInterface(ByVal allow_resizing As Boolean)
		' Base loading runs first, so the columns are looked up only after the base has set up the
		' interface.
		MyBase.LoadInterface(allow_resizing)

		' Shows both money columns with centred text.
		ContentViewGrid.Grid.Columns.Item("building_sum").CellViewer = New CenteredTextViewer
		' These keys must match the ColumnInfo names declared above; renaming a column there needs
		' the same change here.
		ContentViewGrid.Grid.Columns.Item("building_rest").CellViewer = New CenteredTextViewer
	End Sub
End Class
End Namespace
