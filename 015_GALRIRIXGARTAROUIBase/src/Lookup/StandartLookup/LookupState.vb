Imports GALRIRIX.Common.USettings
Imports GALRIRIX.Common.UI.Base
Imports System.Windows.Forms

Namespace Lookup.StandartLookup

    ''' <summary>
    ''' State behind the FormLookup dialog. The view passed in must be a FormLookup, because Lookup
    ''' casts View to that type.
    ''' </summary>
    Public Class LookupState : Inherits BaseState : Implements ILookupState

		''' <summary>
		''' Набор данных для отображения
		''' </summary>
		Public Property Source As DataTable Implements ILookupState.Source
		''' <summary>
		''' Настройки лукап
		''' </summary>
		Public Settings As LookupSettings
		''' <summary>
		''' Текущий фильтр
		''' </summary>
		Public FilterCurrent As LookupFilter
		''' <summary>
		''' Фильтры доступные пользователю
		''' </summary>
		Public Filters() As LookupFilter
		''' <summary>
		''' Массив строк
		''' </summary>
		Public ArrRows As New ArrayList
		''' <summary>
		''' Параметры грида
		''' </summary>
		Public GridInf As GridSettings
		''' <summary>
		''' Массив выбраных строк аналитики
		''' </summary>
		Private _packageRows As New ArrayList
		''' <summary>
		''' Текущий выбраный объект
		''' </summary>
		Public SelectItemAnalytics As System.Data.DataRow = Nothing

		''' <summary>
		''' Тип лукапа
		''' </summary>
		Public ReadOnly Property TypeOfLookup() As TypeLookup
			Get
				Return Settings.TypeOfLookup
			End Get
		End Property
		''' <summary>
		''' Создаем новый объект
		''' </summary>
		Public ReadOnly Property IsCreate() As Boolean
			Get
				Return FilterCurrent.IsCreateNewObject
			End Get
		End Property
		''' <summary>
		''' Флаг поиска по аналитики
		''' </summary>
		Public Property SearchInAnalytics As Boolean

		Public Sub New(ByVal view As IView, ByVal settings As LookupSettings)
			MyBase.New(view)
			Me.Settings = settings
			' Without a default filter, Filters is filled only when there is more than one filter.
			' With exactly one, Filters stays Nothing and that filter becomes current. With none,
			' FilterCurrent is Nothing.
			If Me.Settings.FilterDefault Is Nothing Then
				If settings.Filters.Count > 1 Then
					Filters = settings.Filters
					Me.FilterCurrent = settings.Filters.FirstOrDefault
				Else
					Me.FilterCurrent = settings.Filters.FirstOrDefault
				End If
			Else
				Me.FilterCurrent = Me.Settings.FilterDefault
				Filters = settings.Filters
			End If
			' Applied directly to the dialog's grid, so the view must already hold its grid when
			' the state is built.
			Me.Lookup.ge.Grid.SelectionMode = IIf(settings.IsMultiSelect, SelectionMode.MultiExtended, System.Windows.Forms.SelectionMode.One)
		End Sub
		''' <summary>
		''' Форма на который находится BaseState
		''' </summary>
		Private ReadOnly Property Lookup() As FormLookup
			Get
				Return CType(View, FormLookup)
			End Get
		End Property
		''' <summary>
		''' Контроллер лукап
		''' </summary>
		Public ReadOnly Property Controller() As LookupController
			Get
				Return DirectCast(Me.Lookup.Controller, LookupController)
			End Get
		End Property
		''' <summary>
		''' Текущая строка
		''' </summary>
		Public ReadOnly Property CurrentRow() As Xceed.Grid.DataRow
			Get
				Return Me.Lookup.ge.Grid.CurrentRow
			End Get
		End Property
		''' <summary>
		''' Источник данных грид
		''' </summary>
		Public ReadOnly Property Table() As DataTable
			Get
				Return CurrentRow.GridControl.DataSource
			End Get
		End Property
		''' <summary>
		''' Текущий объект
		''' </summary>
		Public ReadOnly Property SelectItem() As System.Data.DataRow Implements ILookupState.SelectItem
			Get
				' An analytics row, once set, takes precedence over whatever row the grid has
				' current.
				If Not SelectItemAnalytics Is Nothing Then
					Return SelectItemAnalytics
				End If
				If CurrentRow Is Nothing Then
					Return Nothing
				End If
				Return GetRow(Table.Rows.IndexOf(CType(CurrentRow.SourceObject, DataRowView).Row))
			End Get
		End Property
		''' <summary>
		''' Выбраный объект во включая аналитики
		''' </summary>
		Public ReadOnly Property SelectRows(ByVal getIncludingAnalytics As Boolean) As ArrayList Implements ILookupState.SelectRows
			Get
				' Package rows are returned only when asked for and not empty. Otherwise the
				' analytics row alone is returned, then the grid selection. The result is Nothing
				' only when SelectedRows is Nothing.
				If getIncludingAnalytics AndAlso PackageRows.Count > 0 Then Return PackageRows
				Dim arr_select_rows As New ArrayList
				If Not IsNothing(SelectItemAnalytics) Then
					arr_select_rows.Add(SelectItemAnalytics)
					Return arr_select_rows
				ElseIf Not IsNothing(Me.Lookup.ge.Grid.SelectedRows) Then
					For Each r As Xceed.Grid.DataRow In Me.Lookup.ge.Grid.SelectedRows
						arr_select_rows.Add(GetRow(CType(r.GridControl.DataSource, DataTable).Rows.IndexOf(CType(r.SourceObject, DataRowView).Row)))
					Next
					Return arr_select_rows
				End If
				Return Nothing
			End Get
		End Property
		''' <summary>
		''' Выбраный объект
		''' </summary>
		Public ReadOnly Property PackageRows() As ArrayList
			Get
				Return Me._packageRows
			End Get
		End Property
		''' <summary>
		''' Получаем что выбрали в лукап
		''' </summary>
		Private Function GetRow(ByVal index As Integer) As System.Data.DataRow
			' ArrRows overrides the table for indexes it covers. For example, with 3 entries,
			' index 2 comes from ArrRows and index 5 from Table. Table goes through CurrentRow, so
			' the grid must have a current row.
			If ArrRows.Count > index Then
				Return ArrRows.Item(index)
			End If
			Return Table.Rows(index)
		End Function
		''' <summary>
		''' Проверка на наличие выбранной строки
		''' </summary>
		Public ReadOnly Property IsSelected() As Boolean
			Get
				' Looks only at the grid's current row and ignores SelectItemAnalytics.
				Return Not CurrentRow Is Nothing
			End Get
		End Property

	End Class

End Namespace
