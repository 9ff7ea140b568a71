' Exposes grid rows fetched for GARTAROState.ManProcId with an empty filter string and an empty
' argument list, keyed by the ID column.
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The rows of the debtor's property grid (DebtorsPropertyGridView): the procedure's DeptorsProperty records.</summary>
Public Class DebtorsPropertyState
    Inherits GridViewState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            ' Each read of DataSource calls GetByFilter again, so callers get fresh rows.
            Return DeptorsPropertyBO.GetByFilter(GARTAROState.ManProcId, String.Empty, New ArrayList()).DeptorsProperty
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "ID"
        End Get
    End Property
End Class
End Namespace
