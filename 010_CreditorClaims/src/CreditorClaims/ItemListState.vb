Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The grid state of the estate's items: the procedure's items with their groups' names.</summary>
Public Class ItemListState
    Inherits GridViewState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            Return ItemListBO.GetList(GARTAROState.ManProcId).ItemList
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "item_id"
        End Get
    End Property
End Class
End Namespace
