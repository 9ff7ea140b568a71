Namespace CreditorClaims
''' <summary>The estate's list (PledgedItemsView): its rows are the procedure's items with their groups.</summary>
Partial Public Class PledgedItemsView

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "PledgedItems grid"
        End Get
    End Property

    ''' <summary>The view's state: the procedure's items (ItemList) with the name and kind of their group.</summary>
    Protected Class ContentState
        Inherits ItemListState

        Public Sub New(ByVal view As IView)
            MyBase.New(view)
        End Sub
    End Class
End Class
End Namespace
