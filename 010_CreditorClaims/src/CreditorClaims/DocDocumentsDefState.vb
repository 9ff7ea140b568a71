Namespace CreditorClaims
''' <summary>The state of the documents grid grouped by action (DocumentsGridView).</summary>
Public Class DocDocumentsDefState
    Inherits ActionGridViewState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub
End Class
End Namespace
