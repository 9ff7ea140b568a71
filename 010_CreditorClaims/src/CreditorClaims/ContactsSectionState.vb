' Supplies the contacts section grid with its rows. The contact table is loaded on the first read
' of DataSource, has each contact's full name filled in, and is then kept until ClearDataSource
' drops it, so the next read loads it again.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The rows of the contacts section: all contacts, or (byProcedure) the creditors of the selected procedure.</summary>
Public Class ContactsSectionState
    Inherits GridViewState

    Private ReadOnly _byProcedure As Boolean
    Private _data As DataTable

    Public Sub New(ByVal view As IView, ByVal byProcedure As Boolean)
        MyBase.New(view)
        _byProcedure = byProcedure
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            If _data Is Nothing Then
                ' The last argument is the inverse of byProcedure. The procedure and debtor ids
                ' are passed in both cases.
                Dim ds = ContactBO.GetByFilter(New ContactDS(), GARTAROState.ProcedureID, GARTAROState.DebtorID, Nothing, Nothing, Not _byProcedure)
                ContactBO.FillContactFullName(ds)
                _data = ds.Contact
            End If
            Return _data
        End Get
    End Property

    Public Overrides Sub ClearDataSource()
        _data = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "contact_id"
        End Get
    End Property

End Class
End Namespace
