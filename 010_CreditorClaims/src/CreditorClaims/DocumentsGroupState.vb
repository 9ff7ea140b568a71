Namespace CreditorClaims
''' <summary>The state of the documents grid grouped by template group (DocumentsGroupView): the actions' templates only.</summary>
Public Class DocumentsGroupState
    Inherits ActionGridViewState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            Dim table = MyBase.DataSource
            For Each row As DataRow In table.Select("dd_document_id IS NULL")
                table.Rows.Remove(row)
            Next
            Return table
        End Get
    End Property
End Class
End Namespace
