Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The grid state of the financial analysis section: the procedure's analyses.</summary>
Public Class FinanalizState
    Inherits GridViewState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            ' The rate is stored as a fraction (0.075) and typed in percent (7,5): rate_percent is it as typed.
            Dim table = FinanalizBO.GetList(GARTAROState.ManProcId).Finanaliz
            table.Columns.Add("rate_percent", GetType(Double))
            For Each row In table.Where(Function(r) Not r.Isrefinancing_rateNull())
                row("rate_percent") = Math.Round(100 * row.refinancing_rate, 4)
            Next
            table.AcceptChanges()
            Return table
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "finanaliz_id"
        End Get
    End Property
End Class
End Namespace
