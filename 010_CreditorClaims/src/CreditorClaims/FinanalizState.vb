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
            Return FinanalizBO.GetList(GARTAROState.ManProcId).Finanaliz
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "finanaliz_id"
        End Get
    End Property
End Class
End Namespace
