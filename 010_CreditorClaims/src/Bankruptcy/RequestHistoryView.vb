' Shows analytics request history in a grid. It uses a fixed shared column set whose status, type
' and icon columns the base grid control decorates, no default group list, and request-history
' view state. Its controller is taken from the legal-person controller's shared instance.
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.Common.UI.Grids

Namespace Bankruptcy
Public Class RequestHistoryView
    Inherits CreditorClaims.RequestGridControl

    ''' <summary>
    ''' Shared by all instances. The untitled image_status column holds the status icon, and
    ''' date_start is the one column given a descending sort, so the newest requests come first.
    ''' </summary>
    Private Shared _defaultColumns As ColumnInfo() = New ColumnInfo() {
        New ColumnInfo("image_status", String.Empty, 50, True, True),
        New ColumnInfo("type", "Тип запроса", 300, True, True),
        New ColumnInfo("name", "Наименование", 900, True, True),
        New ColumnInfo("inn", "ИНН", 300, True, True),
        New ColumnInfo("ogrn", "ОГРН", 300, True, True),
        New ColumnInfo("status", "Статус", 300, True, True),
        New ColumnInfo("date_start", "Запрос поступил", 300, True, True, GridColumnTypes.Default, Xceed.Grid.SortDirection.Descending, 0),
        New ColumnInfo("date_complete", "Выполнен", 300, True, True)
    }

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Function GetDefaultGroups() As System.Collections.IList
        Return Nothing
    End Function

    Public Overrides Property Controller() As IController
        Get
            ' Ignores what the setter stored and returns whatever LegalPersonControllerType last
            ' registered, which is Nothing until one has been constructed.
            Return App.ClipboardParsing.LegalPersonControllerType.AnalyticsLegalPersonControllerInstance
        End Get
        Set(ByVal value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "AnalyticsRequestHistory grid"
        End Get
    End Property

    Protected Overrides ReadOnly Property CurrentState As CreditorClaims.GridViewState
        Get
            Return New CourtRecords.RequestHistoryState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As CreditorClaims.GridViewState
        Get
            ' DirectCast throws InvalidCastException if State holds another state type.
            Return DirectCast(State, CourtRecords.RequestHistoryState)
        End Get
    End Property

    Protected Overrides Function GetDefaultColumns() As System.Collections.IList
        Return _defaultColumns
    End Function

End Class
End Namespace
