Namespace CreditorClaims
''' <summary>The rows of an accounting list: the selected procedure's transactions its view loads (all, incomes or outcomes).</summary>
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
            If _data Is Nothing Then _data = _load(GARTAROState.ManProcId)
            Return _data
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
