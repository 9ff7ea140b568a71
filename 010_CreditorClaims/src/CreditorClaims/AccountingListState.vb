Imports GARTARO.Domain

Namespace CreditorClaims
''' <summary>
''' The rows of an accounting list: the selected procedure's transactions its view loads (all, incomes or
''' outcomes), within the period of the user's filter ("Фильтр", AccountsFilterSettings) unless it shows all time.
''' </summary>
Public Class AccountingListState
    Inherits AccountViewBase

    Private ReadOnly _load As Func(Of Guid, DataTable)
    Private _data As DataTable

    Public Sub New(ByVal view As IView, ByVal load As Func(Of Guid, DataTable))
        MyBase.New(view)
        _load = load
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            If _data Is Nothing Then
                _data = _load(GARTAROState.ManProcId)
                Dim settings = AccountsFilterSettings
                If Not settings.ShowForAllTime Then
                    For Each row In _data.Select().Where(Function(r) Not IsDBNull(r("transaction_date")) AndAlso
                        (CDate(r("transaction_date")).Date > settings.DateEnd.Date OrElse (settings.DateBegin.HasValue AndAlso CDate(r("transaction_date")).Date < settings.DateBegin.Value.Date)))
                        _data.Rows.Remove(row)
                    Next
                End If
            End If
            Return _data
        End Get
    End Property

    Private _settings As AccountSummarySettings

    ''' <summary>The user's filter of the accounting records (the one "Итоги" uses).</summary>
    Public Property AccountsFilterSettings As AccountSummarySettings
        Get
            If _settings Is Nothing Then _settings = AccountSummaryView.GetAccountSummarySettingColumns()
            Return _settings
        End Get
        Set(value As AccountSummarySettings)
            _settings = value
        End Set
    End Property

    ''' <summary>The date of the list's last operation (today while it has none).</summary>
    Public ReadOnly Property LastOperationDate As Date
        Get
            Dim dates = _load(GARTAROState.ManProcId).Select().Where(Function(r) Not IsDBNull(r("transaction_date"))).Select(Function(r) CDate(r("transaction_date")).Date).ToList()
            Return If(dates.Count = 0, Date.Today, dates.Max())
        End Get
    End Property

    Public Overrides Sub ClearDataSource()
        _data = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "transaction_id"
        End Get
    End Property
End Class
End Namespace
