' Defines the abstract lookup filter. A subclass supplies LoadData to fill the lookup with a
' DataTable. It may also override hooks that open a dialog for a new object, create one from an
' analytics contact, or delete the selected item; the base versions of these hooks do nothing.
' Children lets filters nest, and OptionsForAnalytics carries whether to search analytics and with
' which category.
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.UIBase.Lookup.LookupAnalyticsAPI

Namespace Lookup

#Region "LookupFilter"
	''' <summary> 
	''' ОБЪЕКТ ФИЛЬТРА 
	''' </summary>
	Public MustInherit Class LookupFilter
		Public Title As String
		Public IsFirstFilterInList As Boolean = False

		Public Analytics As New OptionsForAnalytics
		''' <summary>
		''' This field is Shared, so every filter uses this one column layout for analytics results.
		''' Only stitle carries sort arguments, ordering ascending.
		''' </summary>
		Public Shared ColumnsAnalytics As ColumnInfo() = {
				New ColumnInfo(LookupAnalyticsColumnInfo.analytics_image, String.Empty, 7, True, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.address, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.addressf, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.date_reg, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.fio, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.id, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.inn, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.ogrn, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.okpo, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.region, String.Empty, 100, True),
				New ColumnInfo(LookupAnalyticsColumnInfo.stitle, String.Empty, 100, True, False, 0, Xceed.Grid.SortDirection.Ascending, 0),
				New ColumnInfo(LookupAnalyticsColumnInfo.title, String.Empty, 100, True)
			}

		Public Columns As ColumnInfo()
		Public MustOverride Function LoadData() As DataTable
		''' <summary>
		''' A filter shown in a list control that displays items by ToString appears under its
		''' Title.
		''' </summary>
		Public Overrides Function ToString() As String
			Return Title
		End Function
		Public Children As LookupFilter()
		Public IsCreateNewObject As Boolean
		Public Overridable Function CreateDialogNewObject() As Form
			Return Nothing
		End Function
		''' <summary>
		''' forcedShowForms defaults to True when the caller omits it. The base version ignores all
		''' three arguments and returns Nothing.
		''' </summary>
		Public Overridable Function CreateDialogNewObjectOfAnalytics(ByVal contact As GALRIRIX.GARTARO.Analytics.Serialization.ContactLite, _
																	 ByVal showForms As Boolean, Optional ByVal forcedShowForms As Boolean = True) As DataRow
			Return Nothing
		End Function

		''' <summary>
		''' Удаление выбранного в Лукапе елемента. Используется, к примеру, при удалении графика движений суммы задолженности
		''' </summary>
		Public Overridable Sub DeleteObject(ByVal owner As System.Windows.Forms.Form, deletedObject As Object)
		End Sub


		''' <summary>
		''' These context ids stay at Guid.Empty until set; subclasses can read them when loading or
		''' creating data.
		''' </summary>
		Public DocID As Guid
		Public ManProcId As Guid
		Public ManagerID As Guid
		Public ProcedureID As Guid
		Public DeptorID As Guid

	End Class
#End Region


#Region "OptionsForAnalytics.   05.08.2013"

	''' <summary> Параметры фильтра для обращения к аналитике </summary>
	Public Class OptionsForAnalytics
		''' <summary> Признак обращения к аналитике </summary>
		Public SearchInAnalytics As Boolean = False
		''' <summary> Параметры селектирования </summary>
		Private _categorySearch As String
		''' <summary>
		''' Параметры селектирования
		''' </summary>
		Public Property CategorySearch() As String
			Get
				Return _categorySearch
			End Get
			Set(ByVal value As String)
				_categorySearch = value
			End Set
		End Property
	End Class

#End Region

End Namespace
